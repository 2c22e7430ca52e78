-- udsp_UNDA_Data_Get_PublishListDocuments_ByCriteria(@ClientId, @ContactId, @ObjId_List, @LanguageId, @isAscending, @sortField, @pageIndex, @pageSize, @Total OUTPUT): one page (from 1; 0 reads as 1) of a document list's documents in the language, sorted by filename, filetype, filesize or (else) filedate (002 GetByCriteria, 029 Data/PreviewDocument).
WITH docs AS (
    SELECT d.fk_CORE_Base_Client_id AS ClientId, d.fk_UNDA_Data_Obj_id_List AS ObjIdList, d.fk_UNDA_Data_Obj_Id_Document AS ObjIdDocument, d.UploadOrigin, d.FileType,
        d.FileSize, d.FileDate, d.Version, l.fk_CORE_Code_Language_id AS LanguageId, l.FileName, l.FilePath, l.Legend, d.UserID_Created AS UserId, d.UsePdfBrowser,
        CASE LOWER(@sortField) WHEN 'filename' THEN l.FileName WHEN 'filetype' THEN d.FileType WHEN 'filesize' THEN d.FileSize ELSE d.FileDate END AS SortKey
    FROM UNDA_Data_Publish_ListDocument d
    JOIN UNDA_Data_Publish_ListDocument_Lang l ON l.fk_UNDA_Data_Publish_ListDocument_Id = d.UNDA_Data_Publish_ListDocument_Id AND l.fk_CORE_Code_Language_id = @LanguageId AND l.Hide = 0
    WHERE d.fk_CORE_Base_Client_id = @ClientId AND d.fk_UNDA_Data_Obj_id_List = @ObjId_List AND d.Hide = 0)
SELECT ClientId, ObjIdList, ObjIdDocument, UploadOrigin, FileType, FileSize, FileDate, Version, LanguageId, FileName, FilePath, Legend, UserId, UsePdfBrowser FROM docs
ORDER BY CASE WHEN @isAscending = 1 THEN SortKey END, CASE WHEN @isAscending = 0 THEN SortKey END DESC
LIMIT @pageSize OFFSET (MAX(COALESCE(@pageIndex, 1), 1) - 1) * @pageSize;
SELECT COUNT(*) AS [@Total] FROM UNDA_Data_Publish_ListDocument d
    JOIN UNDA_Data_Publish_ListDocument_Lang l ON l.fk_UNDA_Data_Publish_ListDocument_Id = d.UNDA_Data_Publish_ListDocument_Id AND l.fk_CORE_Code_Language_id = @LanguageId AND l.Hide = 0
    WHERE d.fk_CORE_Base_Client_id = @ClientId AND d.fk_UNDA_Data_Obj_id_List = @ObjId_List AND d.Hide = 0;
