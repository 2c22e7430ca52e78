-- udsp_CU_Remove_CUB_FILES_FILES_CATEGORIES(@cub_files_categories_Id, @cub_files_Id): 005 CubFileCategory.RemoveCategory,
-- unlinks the category from the file.
DELETE FROM _CUB_FILES_FILES_CATEGORIES WHERE fk_CUB_FILES_Id = @cub_files_Id AND fk_CUB_FILES_CATEGORIES_Id = @cub_files_categories_Id;
