-- udsp_CU_Update_PublishedPages_To_Delete(@Ids, @Deleted, @Status, @UserId): 005 UtilCommon.UpdatePublishedPagesToDelete:
-- of the comma-separated log rows, whether their file is off the web and the outcome (LogStatus: 1 normal, 2 failed,
-- 3 deleted), as task PageDelete's own update sets them, with the user and the date.
UPDATE _CUB_log_PublishedPages SET Deleted = @Deleted, Status = @Status, UserId = @UserId, Date_Modified = GETDATE()
WHERE ',' || REPLACE(@Ids, ' ', '') || ',' LIKE '%,' || _CUB_log_PublishedPages_Id || ',%';
