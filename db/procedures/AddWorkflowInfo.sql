-- AddWorkflowInfo(@WorkflowId, @ObjId, @ContactId, @Id OUTPUT): opens the log of one workflow run
-- (WorkflowInfo.CreateNewInfo); @Id is the new run's id.
INSERT INTO WORKFLOWINFO (workflow_id, obj_id, contact_id, startdate, running)
    VALUES (@WorkflowId, @ObjId, COALESCE(@ContactId, 0), CURRENT_TIMESTAMP, 1);
SELECT last_insert_rowid() AS [@Id];
