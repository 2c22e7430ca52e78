-- udsp_UNDA_Insert_Data_HistoryLog(@ObjPageId, @UserId, @NewId OUTPUT): one history entry per save of a page's properties (002 InsertHistoryLog).
INSERT INTO UNDA_Data_HistoryLog (fk_UNDA_Data_Obj_id_Page, UserID_Created, Date_Created) VALUES (@ObjPageId, @UserId, GETDATE());
SELECT last_insert_rowid() AS [@NewId];
