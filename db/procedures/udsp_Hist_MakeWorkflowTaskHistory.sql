-- udsp_Hist_MakeWorkflowTaskHistory(@obj_workflow_id, @workflow_task_id, @fk_contact_id_history, @activity_history):
-- a step's state for an object's workflow as it is now.
INSERT INTO OBJ_WORKFLOW_TASK_HIST (obj_Workflow_task_id, obj_Workflow_id, Workflow_task_id, plannedDate,
                                    plannedDate_History, checked, checked_History, selected, done, result, [data],
                                    activity_history, fk_contact_id_history, date_history)
    SELECT obj_workflow_task_id, obj_workflow_id, workflow_task_id, plannedDate, plannedDate_history, checked,
           checked_History, selected, done, result, [data], @activity_history, @fk_contact_id_history, GETDATE()
    FROM OBJ_WORKFLOW_TASK WHERE obj_workflow_id = @obj_workflow_id AND workflow_task_id = @workflow_task_id;
