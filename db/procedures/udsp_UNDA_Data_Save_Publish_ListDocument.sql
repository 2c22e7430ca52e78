-- udsp_UNDA_Data_Save_Publish_ListDocument(@ClientId, @ObjId_List, @ObjId_Document, @UploadOrigin, @FileType, @FileSize, @FileDate, @Version, @UsePdfBrowser, @LanguageId, @FileName, @FilePath, @Legend, @UserId, @PublishListDocumentId OUTPUT): a document's entry in its document list, its name and path in the language; a list id of 0 keeps the entry's list (002 SavePublishDocument, 005 ContentPropertiesUtility.SavePublishDocument).
UPDATE UNDA_Data_Publish_ListDocument SET fk_UNDA_Data_Obj_id_List = COALESCE(NULLIF(@ObjId_List, 0), fk_UNDA_Data_Obj_id_List), UploadOrigin = @UploadOrigin, FileType = @FileType, FileSize = COALESCE(@FileSize, 0),
    FileDate = @FileDate, Version = COALESCE(@Version, 0), UsePdfBrowser = COALESCE(@UsePdfBrowser, 0), Hide = 0, Date_Modified = GETDATE(), UserID_Modified = COALESCE(@UserId, 0)
    WHERE fk_CORE_Base_Client_id = @ClientId AND fk_UNDA_Data_Obj_Id_Document = @ObjId_Document;
INSERT INTO UNDA_Data_Publish_ListDocument (fk_CORE_Base_Client_id, fk_UNDA_Data_Obj_id_List, fk_UNDA_Data_Obj_Id_Document, UploadOrigin, Version, UsePdfBrowser,
        FileType, FileSize, FileDate, Hide, Date_Created, UserID_Created)
    SELECT @ClientId, @ObjId_List, @ObjId_Document, COALESCE(@UploadOrigin, 0), COALESCE(@Version, 0), COALESCE(@UsePdfBrowser, 0), @FileType, COALESCE(@FileSize, 0), @FileDate, 0, GETDATE(), COALESCE(@UserId, 0)
    WHERE NOT EXISTS (SELECT 1 FROM UNDA_Data_Publish_ListDocument WHERE fk_CORE_Base_Client_id = @ClientId AND fk_UNDA_Data_Obj_Id_Document = @ObjId_Document);
DELETE FROM UNDA_Data_Publish_ListDocument_Lang WHERE fk_CORE_Code_Language_id = @LanguageId AND fk_UNDA_Data_Publish_ListDocument_Id =
    (SELECT UNDA_Data_Publish_ListDocument_Id FROM UNDA_Data_Publish_ListDocument WHERE fk_CORE_Base_Client_id = @ClientId AND fk_UNDA_Data_Obj_Id_Document = @ObjId_Document);
INSERT INTO UNDA_Data_Publish_ListDocument_Lang (fk_UNDA_Data_Publish_ListDocument_Id, fk_CORE_Code_Language_id, FileName, FilePath, Legend, Hide, Date_Created, UserID_Created)
    SELECT UNDA_Data_Publish_ListDocument_Id, COALESCE(@LanguageId, 0), @FileName, @FilePath, @Legend, 0, GETDATE(), COALESCE(@UserId, 0)
    FROM UNDA_Data_Publish_ListDocument WHERE fk_CORE_Base_Client_id = @ClientId AND fk_UNDA_Data_Obj_Id_Document = @ObjId_Document;
SELECT UNDA_Data_Publish_ListDocument_Id AS [@PublishListDocumentId] FROM UNDA_Data_Publish_ListDocument WHERE fk_CORE_Base_Client_id = @ClientId AND fk_UNDA_Data_Obj_Id_Document = @ObjId_Document;
