-- AddTask(@WorkflowId, @TaskId, @Id OUTPUT): appends a step of task kind @TaskId to a workflow (Workflow.AddTask).
INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, Param1value, Param2value)
    SELECT @WorkflowId, @TaskId,
           (SELECT COALESCE(MAX(stepnr), 0) + 1 FROM WORKFLOW_TASK WHERE workflow_id = @WorkflowId),
           taskname, param1default, param2default
    FROM TASK WHERE task_id = @TaskId;
SELECT CASE WHEN changes() > 0 THEN last_insert_rowid() ELSE 0 END AS [@Id];
