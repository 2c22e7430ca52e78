-- udsp_UNDA_Data_Get_PublishListDocument_ToSync(@ClientId, @ObjId_Documents): the list entries of the documents named in the comma separated id list, one row a language (002 GetPublishDocumentToSync, 029 Data/GetPublishDocumentToSync).
SELECT d.fk_CORE_Base_Client_id AS ClientId, d.fk_UNDA_Data_Obj_id_List AS ObjIdList, d.fk_UNDA_Data_Obj_Id_Document AS ObjIdDocument, d.UploadOrigin, d.FileType,
    d.FileSize, d.FileDate, d.Version, l.fk_CORE_Code_Language_id AS LanguageId, l.FileName, l.FilePath, l.Legend, d.UserID_Created AS UserId, d.UsePdfBrowser
FROM UNDA_Data_Publish_ListDocument d
JOIN UNDA_Data_Publish_ListDocument_Lang l ON l.fk_UNDA_Data_Publish_ListDocument_Id = d.UNDA_Data_Publish_ListDocument_Id AND l.Hide = 0
WHERE d.fk_CORE_Base_Client_id = @ClientId AND d.Hide = 0 AND INSTR(',' || @ObjId_Documents || ',', ',' || d.fk_UNDA_Data_Obj_Id_Document || ',') > 0;
