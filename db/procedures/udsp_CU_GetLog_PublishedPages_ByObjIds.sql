-- udsp_CU_GetLog_PublishedPages_ByObjIds(@objIds): 005 UtilCommon.GetDeletePhysicalFiles (DeleteResourceDto, Publish's
-- CleanUpPhysicalFiles): the logged files of the comma-separated objects that are marked for deletion and not yet
-- deleted (Publish takes off each file this returns, right after its upload), as udsp_CU_Get_PublishedPagesByFilePath.
SELECT _CUB_log_PublishedPages_Id AS Id, fk_Object_Id AS ObjId, fk_Object_Id_Web AS ObjIdWeb, fk_Language_Id AS LanguageId,
       FileName, FilePath, FTPPath AS FtpPath, LanguagePath, UrlPath, ClassId, TargetPath, SourcePath, TemplatePath,
       Published, ToDelete, Deleted, Status
FROM _CUB_log_PublishedPages
WHERE ',' || REPLACE(@objIds, ' ', '') || ',' LIKE '%,' || fk_Object_Id || ',%' AND ToDelete = 1 AND Deleted = 0
ORDER BY _CUB_log_PublishedPages_Id;
