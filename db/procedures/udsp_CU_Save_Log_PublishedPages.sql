-- udsp_CU_Save_Log_PublishedPages(@classId, @ObjectId, @WebId, @LanguageId, @FileName, @FilePath, @templatePath, @LanguagePath, @UrlPath, @FTPPath, @SourcePath, @TargetPath, @Published, @ToDelete, @Deleted, @Status, @UserId)
-- Task Publish: what it put on a web, one row per object, web, language and file name (updated when published again).
DECLARE @id INT;
SET @id = (SELECT _CUB_log_PublishedPages_Id FROM _CUB_log_PublishedPages WHERE fk_Object_Id = @ObjectId AND fk_Object_Id_Web = @WebId
           AND fk_Language_Id = COALESCE(@LanguageId, 0) AND FileName = COALESCE(@FileName, ''));
IF @id IS NULL
BEGIN
    INSERT INTO _CUB_log_PublishedPages (fk_Object_Id, fk_Object_Id_Web, fk_Language_Id, FileName) VALUES (@ObjectId, @WebId, COALESCE(@LanguageId, 0), COALESCE(@FileName, ''));
    SET @id = last_insert_rowid();
END
UPDATE _CUB_log_PublishedPages SET ClassId = COALESCE(@classId, 0), FilePath = COALESCE(@FilePath, ''), TemplatePath = COALESCE(@templatePath, ''),
    LanguagePath = COALESCE(@LanguagePath, ''), UrlPath = COALESCE(@UrlPath, ''), FTPPath = COALESCE(@FTPPath, ''), SourcePath = COALESCE(@SourcePath, ''),
    TargetPath = COALESCE(@TargetPath, ''), Published = COALESCE(@Published, 1), ToDelete = COALESCE(@ToDelete, 0), Deleted = COALESCE(@Deleted, 0),
    Status = COALESCE(@Status, 1), UserId = @UserId, Date_Modified = GETDATE()
WHERE _CUB_log_PublishedPages_Id = @id;
