-- udsp_CU_Abort_WorkFlow(@obj_workflow_id, @contact_id, @workflowInfo_id, @debugInfo, @plannedDate, @next_task_id, @workflow_task_id):
-- ends a run by hand (WorkflowUserControl): the user's reason goes into the run's messages, the object's workflow
-- stops until it is set executable again; where the scheduler planned a next task, that plan is kept.
INSERT INTO WORKFLOWINFO_DETAIL (fk_workflowInfo_id, info, infoType) VALUES (@workflowInfo_id, 'Aborted (' || @contact_id || '): ' || COALESCE(@debugInfo, ''), 0);
UPDATE WORKFLOWINFO SET running = 0, enddate = CURRENT_TIMESTAMP WHERE workflowInfo_id = @workflowInfo_id;
UPDATE OBJ_WORKFLOW SET Executable = 0, nexttaskid = @next_task_id WHERE obj_workflow_id = @obj_workflow_id;
UPDATE OBJ_WORKFLOW_TASK SET plannedDate = @plannedDate WHERE obj_workflow_id = @obj_workflow_id AND workflow_task_id = @workflow_task_id AND @plannedDate IS NOT NULL;
