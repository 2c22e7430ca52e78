-- udsp_CU_IsAssignedTo_CUB_FILES_FILES_CATEGORIES(@cub_files_Id, @cub_files_categories_Id): 005
-- CubFileCategory.IsAssignedToCubFile, how often the category is linked to the file.
SELECT COUNT(*) FROM _CUB_FILES_FILES_CATEGORIES WHERE fk_CUB_FILES_Id = @cub_files_Id AND fk_CUB_FILES_CATEGORIES_Id = @cub_files_categories_Id;
