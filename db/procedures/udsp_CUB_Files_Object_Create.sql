-- udsp_CUB_Files_Object_Create(@tplpath): 005 CubFile.Create_CUB_FILES_Object_Data (RetrieveFileInformation): links each file
-- object (class 9) whose Filename and TemplatePath are those of a _CUB_FILES row under the template path @tplpath to that
-- row, in the value's language, once (as udsp_CU_Insert_CUB_FILES_Object).
INSERT INTO _CUB_FILES_Object (fk_CUB_FILES_Id, fk_obj_id, obj_lang, projectType, fk_obj_id_Project, Hide, last_user, created, modified)
SELECT DISTINCT cf._CUB_FILES_Id, v.obj_id, v.language_id, 0, 0, 0, 0, GETDATE(), GETDATE()
FROM _CUB_FILES cf
JOIN OBJ_PROP_VALUE v ON v.[value] = cf.filename
JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id AND f.propertyname = 'Filename'
JOIN OBJ o ON o.obj_id = v.obj_id AND o.obj_class_id = 9
JOIN OBJ_PROP_VALUE tv ON tv.obj_id = v.obj_id
JOIN OBJ_PROP_FIELD tf ON tf.obj_prop_field_id = tv.obj_prop_field_id AND tf.propertyname = 'TemplatePath'
WHERE cf.Hide = 0 AND trim(tv.[value], '/') = trim(cf.templatepath, '/')
  AND substr(trim(cf.templatepath, '/') || '/', 1, length(trim(@tplpath, '/')) + 1) = trim(@tplpath, '/') || '/'
  AND NOT EXISTS (SELECT 1 FROM _CUB_FILES_Object x WHERE x.fk_CUB_FILES_Id = cf._CUB_FILES_Id AND x.fk_obj_id = v.obj_id AND x.obj_lang = v.language_id);
