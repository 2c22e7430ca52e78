-- udsp_CUB_FILES_update_usage_count(@CubFileId): 005 CubFile.UpdateUsageCount(ForAllCubFiles): how many visible
-- file objects use the file; without an id, every file's count.
UPDATE _CUB_FILES SET usage_count = (SELECT COUNT(*) FROM _CUB_FILES_Object o
    WHERE o.fk_CUB_FILES_Id = _CUB_FILES._CUB_FILES_Id AND o.Hide = 0)
WHERE @CubFileId IS NULL OR _CUB_FILES_Id = @CubFileId;
