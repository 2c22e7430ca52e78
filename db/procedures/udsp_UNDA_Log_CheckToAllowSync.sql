-- udsp_UNDA_Log_CheckToAllowSync(): 1 while a sync asked for (InsertLogSyncBase) is not sent yet (002 CheckAllowSync, 029 Data/PublishFullProp).
SELECT CASE WHEN EXISTS (SELECT 1 FROM UNDA_Log_SyncBase WHERE Status = 0) THEN 1 ELSE 0 END;
