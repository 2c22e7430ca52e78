-- udsp_CU_Update_Log_PublishedPages_UnwantDelete(@UserId): 005 UtilCommon.UpdateUnwantDeleteInLogPublish, before task
-- PageDelete: a file marked for deletion whose object is still published on that web (its relation not deleted and
-- published, status 3) stays.
UPDATE _CUB_log_PublishedPages SET ToDelete = 0, UserId = @UserId, Date_Modified = GETDATE()
WHERE ToDelete = 1 AND Deleted = 0
  AND EXISTS (SELECT 1 FROM OBJ_RELATIONS r WHERE r.child_obj_id = _CUB_log_PublishedPages.fk_Object_Id AND r.status = 3);
