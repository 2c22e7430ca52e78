-- udsp_Get_ContainersHaveScheduleToActive(@ParentList): 005 Utility.IsActiveEntry: a row for the entry @ParentList
-- while it waits for a planned activation (a step of task Active, 5, not done, planned in the future), else none.
SELECT DISTINCT ow.obj_id FROM OBJ_WORKFLOW ow
    INNER JOIN OBJ_WORKFLOW_TASK owt ON owt.obj_workflow_id = ow.obj_workflow_id
    INNER JOIN WORKFLOW_TASK wt ON wt.workflow_task_id = owt.workflow_task_id
    WHERE ow.obj_id = @ParentList AND wt.task_id = 5 AND owt.done IS NULL AND owt.plannedDate > GETDATE();
