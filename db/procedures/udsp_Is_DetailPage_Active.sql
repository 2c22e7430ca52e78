-- udsp_Is_DetailPage_Active(@detail_page_id): 0 when the page may be published (Utility.IsDetailPageActive), else
-- the number of its entries (child objects) that still wait for a planned activation (a step of task Active, 5).
SELECT COUNT(*) FROM OBJ_RELATIONS r
    INNER JOIN OBJ_WORKFLOW ow ON ow.obj_id = r.child_obj_id
    INNER JOIN OBJ_WORKFLOW_TASK owt ON owt.obj_workflow_id = ow.obj_workflow_id
    INNER JOIN WORKFLOW_TASK wt ON wt.workflow_task_id = owt.workflow_task_id
    WHERE r.parent_obj_id = @detail_page_id AND wt.task_id = 5 AND owt.done IS NULL AND owt.plannedDate > GETDATE();
