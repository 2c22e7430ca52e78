-- udsp_CU_CUB_FILES_CATEGORIES_By_FileCategoryID(@cub_file_categories_Id): one file category (CubFileCategory.LoadByID).
SELECT _CUB_FILES_CATEGORIES_Id, category_name, status, type, Mandatory FROM _CUB_FILES_CATEGORIES
WHERE _CUB_FILES_CATEGORIES_Id = @cub_file_categories_Id;
