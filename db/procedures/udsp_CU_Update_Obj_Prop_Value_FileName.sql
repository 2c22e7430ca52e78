-- udsp_CU_Update_Obj_Prop_Value_FileName(@folder, @fileName, @referFileName, @class_id): 005
-- UtilCommon.UpdateObj_Prop_Value_FileName (RetrieveFileInformation, a file or image renamed for its non-ASCII
-- letters): the objects whose Filename is the old name @referFileName and whose TemplatePath is the folder @folder
-- (slashes at either end do not count) get the new name; the file and the image objects of a folder share its files.
UPDATE OBJ_PROP_VALUE SET [value] = @fileName
WHERE obj_prop_field_id IN (SELECT obj_prop_field_id FROM OBJ_PROP_FIELD WHERE propertyname = 'Filename') AND [value] = @referFileName
  AND obj_id IN (SELECT tv.obj_id FROM OBJ_PROP_VALUE tv JOIN OBJ_PROP_FIELD tf ON tf.obj_prop_field_id = tv.obj_prop_field_id
                 WHERE tf.propertyname = 'TemplatePath' AND TRIM(tv.[value], '/') = TRIM(@folder, '/'));
