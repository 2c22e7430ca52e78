-- udsp_CU_Set_Workflow_PlannedDate_ForExpiredPage(@ObjId): task Publish and 029's content save: a page whose content
-- properties end (Date_ValidTo, DeleteExpired) in the future has the waiting step of its workflows planned for that
-- date, so that the workflow runs again when the page expires.
UPDATE OBJ_WORKFLOW_TASK SET plannedDate_history = plannedDate,
    plannedDate = (SELECT MIN(p.Date_ValidTo) FROM UNDA_Data_ObjContent_Properties p
                   WHERE p.fk_UNDA_Data_Obj_id = @ObjId AND p.Hide = 0 AND p.DeleteExpired = 1 AND p.Date_ValidTo > GETDATE())
WHERE done IS NULL
  AND EXISTS (SELECT 1 FROM UNDA_Data_ObjContent_Properties p
              WHERE p.fk_UNDA_Data_Obj_id = @ObjId AND p.Hide = 0 AND p.DeleteExpired = 1 AND p.Date_ValidTo > GETDATE())
  AND obj_workflow_task_id IN (SELECT t.obj_workflow_task_id FROM OBJ_WORKFLOW_TASK t
      INNER JOIN OBJ_WORKFLOW w ON w.obj_workflow_id = t.obj_workflow_id AND w.nexttaskid = t.workflow_task_id
      WHERE w.obj_id = @ObjId AND w.active = 1);
