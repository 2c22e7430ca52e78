-- udsp_UNDA_Log_Insert_SyncBase(@QST_ContactId): a sync of the base and code data asked for by the contact (002 InsertLogSyncBase, 029 Data/Sync); DataService.SyncBaseCode sends it.
INSERT INTO UNDA_Log_SyncBase (fk_CONT_Data_Contact_id, Status, Date_Created) VALUES (COALESCE(@QST_ContactId, 0), 0, GETDATE());
