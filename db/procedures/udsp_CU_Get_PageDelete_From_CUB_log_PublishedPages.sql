-- udsp_CU_Get_PageDelete_From_CUB_log_PublishedPages(@WebId): task PageDelete: the files marked for deletion on a web
-- and not yet deleted, with the object's class.
SELECT l._CUB_log_PublishedPages_Id, l.fk_Object_Id, l.fk_Object_Id_Web, l.FTPPath, l.FilePath, l.LanguagePath, l.FileName,
       l.ToDelete, l.Deleted, l.Published, COALESCE(NULLIF(l.ClassId, 0), o.obj_class_id, 3) AS ClassId, l.TemplatePath, l.TargetPath, l.SourcePath
FROM _CUB_log_PublishedPages l LEFT JOIN OBJ o ON o.obj_id = l.fk_Object_Id
WHERE l.fk_Object_Id_Web = @WebId AND l.ToDelete = 1 AND l.Deleted = 0
ORDER BY l._CUB_log_PublishedPages_Id;
