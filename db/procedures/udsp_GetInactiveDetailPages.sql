-- udsp_GetInactiveDetailPages(@pageId): 005 Publish: the pages below @pageId that are not published yet, as
-- udsp_Is_DetailPage_Active counts them (an entry waits for a planned activation, a step of task Active, 5).
SELECT DISTINCT c.obj_id FROM GetChildObjects(0, @pageId) c
    INNER JOIN OBJ_RELATIONS r ON r.parent_obj_id = c.obj_id
    INNER JOIN OBJ_WORKFLOW ow ON ow.obj_id = r.child_obj_id
    INNER JOIN OBJ_WORKFLOW_TASK owt ON owt.obj_workflow_id = ow.obj_workflow_id
    INNER JOIN WORKFLOW_TASK wt ON wt.workflow_task_id = owt.workflow_task_id
    WHERE c.obj_class_id IN (3, 91) AND c.status < 9 AND wt.task_id = 5 AND owt.done IS NULL AND owt.plannedDate > GETDATE();
