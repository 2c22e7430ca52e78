-- udsp_CU_Check_Image_Status(@folder, @filename): 005 Obj.CheckStatus, as udsp_CU_Check_File_Status over the image objects
-- (class 6) that show the file @filename of the template path @folder (matched as udsp_CU_GetImageObject does): 1 when one
-- hangs on a published relation (live), 0 when only on unpublished ones (in the workflow), NULL when none uses it.
SELECT MAX(CASE WHEN r.status = 3 THEN 1 ELSE 0 END)
FROM OBJ_PROP_VALUE v
JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id AND f.propertyname = 'Filename'
JOIN OBJ o ON o.obj_id = v.obj_id AND o.obj_class_id = 6
JOIN OBJ_PROP_VALUE tv ON tv.obj_id = v.obj_id
JOIN OBJ_PROP_FIELD tf ON tf.obj_prop_field_id = tv.obj_prop_field_id AND tf.propertyname = 'TemplatePath'
JOIN OBJ_RELATIONS r ON r.child_obj_id = v.obj_id AND r.status <> 9
WHERE v.[value] = @filename AND trim(tv.[value], '/') = trim(@folder, '/');
