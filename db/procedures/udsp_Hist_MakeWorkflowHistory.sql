-- udsp_Hist_MakeWorkflowHistory(@obj_id, @workflow_id, @role_id, @event_id, @fk_contact_id_history,
-- @activity_history): records a change of an object's workflow assignment.
INSERT INTO OBJ_WORKFLOW_HIST (obj_id, workflow_id, role_id, event_id, activity_history, fk_contact_id_history)
    VALUES (@obj_id, @workflow_id, @role_id, @event_id, @activity_history, @fk_contact_id_history);
