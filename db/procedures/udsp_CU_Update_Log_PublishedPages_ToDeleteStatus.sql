-- udsp_CU_Update_Log_PublishedPages_ToDeleteStatus(@PublishedPageIds, @ToDelete): 005 UtilCommon.UpdatePublishedPagesToDeleteStatus:
-- the comma-separated log rows are marked for deletion (1) or kept (0), when an object's file or image is renamed or replaced.
UPDATE _CUB_log_PublishedPages SET ToDelete = @ToDelete, Date_Modified = GETDATE()
WHERE ',' || REPLACE(@PublishedPageIds, ' ', '') || ',' LIKE '%,' || _CUB_log_PublishedPages_Id || ',%';
