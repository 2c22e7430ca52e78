-- udsp_CU_Get_PublishedPagesByFilePath(@FilePath, @FileName): 005 UtilCommon.GetLogPublishedPagesByFilePath (task
-- CleanUpIntranetFiles): what Publish logged of a file of that folder (slashes at either end do not count) and name,
-- in the column types that UtilCommon.GetResource reads.
SELECT _CUB_log_PublishedPages_Id AS Id, fk_Object_Id AS ObjId, fk_Object_Id_Web AS ObjIdWeb, fk_Language_Id AS LanguageId,
       FileName, FilePath, FTPPath AS FtpPath, LanguagePath, UrlPath, ClassId, TargetPath, SourcePath, TemplatePath,
       Published, ToDelete, Deleted, Status
FROM _CUB_log_PublishedPages
WHERE TRIM(FilePath, '/') = TRIM(COALESCE(@FilePath, ''), '/') AND FileName = @FileName;
