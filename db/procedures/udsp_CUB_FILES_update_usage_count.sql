-- udsp_CUB_FILES_update_usage_count(@CubFileId): 005 CubFile.UpdateUsageCount(ForAllCubFiles): how many visible
-- file objects use the file (whose current file it is: its Filename, as udsp_CU_Check_File_Status); without an id,
-- every file's count.
UPDATE _CUB_FILES SET usage_count = (SELECT COUNT(*) FROM _CUB_FILES_Object o
    WHERE o.fk_CUB_FILES_Id = _CUB_FILES._CUB_FILES_Id AND o.Hide = 0
      AND EXISTS (SELECT 1 FROM OBJ_PROP_VALUE v INNER JOIN OBJ_PROP_FIELD pf ON pf.obj_prop_field_id = v.obj_prop_field_id AND pf.propertyname = 'Filename'
                  WHERE v.obj_id = o.fk_obj_id AND v.[value] = _CUB_FILES.filename))
WHERE @CubFileId IS NULL OR _CUB_FILES_Id = @CubFileId;
