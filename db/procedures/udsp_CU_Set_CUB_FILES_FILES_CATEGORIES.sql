-- udsp_CU_Set_CUB_FILES_FILES_CATEGORIES(@cub_files_categories_Id, @cub_files_Id): 005 CubFileCategory.SetCategory,
-- links the category to the file of _CUB_FILES (once).
INSERT INTO _CUB_FILES_FILES_CATEGORIES (fk_CUB_FILES_Id, fk_CUB_FILES_CATEGORIES_Id)
SELECT @cub_files_Id, @cub_files_categories_Id
WHERE NOT EXISTS (SELECT 1 FROM _CUB_FILES_FILES_CATEGORIES
                  WHERE fk_CUB_FILES_Id = @cub_files_Id AND fk_CUB_FILES_CATEGORIES_Id = @cub_files_categories_Id);
