-- udsp_CU_GetLog_PublishedPages_ByObjId(@objId, @Published, @ToDelete, @Deleted): 005 UtilCommon.GetLogPublishedPagesByObjId
-- (ChangePublishedPagesToDeleteStatus): what Publish logged of the object, each flag filtering only when given, in the
-- columns and types of udsp_CU_Get_PublishedPagesByFilePath.
SELECT _CUB_log_PublishedPages_Id AS Id, fk_Object_Id AS ObjId, fk_Object_Id_Web AS ObjIdWeb, fk_Language_Id AS LanguageId,
       FileName, FilePath, FTPPath AS FtpPath, LanguagePath, UrlPath, ClassId, TargetPath, SourcePath, TemplatePath,
       Published, ToDelete, Deleted, Status
FROM _CUB_log_PublishedPages
WHERE fk_Object_Id = @objId AND (@Published IS NULL OR Published = @Published)
  AND (@ToDelete IS NULL OR ToDelete = @ToDelete) AND (@Deleted IS NULL OR Deleted = @Deleted);
