-- udsp_DeleteShadowTask(@parentListId, @shadowContainerId): 005 Utility.DeleteShadowTask, when a list entry is deleted
-- (Obj.Delete): the steps of task ShadowCopy onto the list @parentListId (its Value1) that the originals of the entry
-- (its parents by a shadow-copy relation, mode 8) hold for it, so that no workflow makes the deleted copy again.
DELETE FROM OBJ_WORKFLOW_TASK
WHERE obj_workflow_id IN (SELECT ow.obj_workflow_id FROM OBJ_WORKFLOW ow INNER JOIN OBJ_RELATIONS r ON r.parent_obj_id = ow.obj_id
                          WHERE r.child_obj_id = @shadowContainerId AND r.mode = 8)
  AND workflow_task_id IN (SELECT wt.workflow_task_id FROM WORKFLOW_TASK wt INNER JOIN TASK t ON t.task_id = wt.task_id
                           WHERE t.taskname = 'ShadowCopy' AND wt.Param1value = CAST(@parentListId AS TEXT));
