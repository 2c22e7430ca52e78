-- udsp_CU_Get_CUB_FILES_CATEGORIES_All(): every file category (CubFileCategory.GetAll, the category admin's grid).
SELECT _CUB_FILES_CATEGORIES_Id, category_name, status, type, Mandatory FROM _CUB_FILES_CATEGORIES
ORDER BY category_name;
