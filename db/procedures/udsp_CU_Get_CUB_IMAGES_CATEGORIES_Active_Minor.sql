-- udsp_CU_Get_CUB_IMAGES_CATEGORIES_Active_Minor(@cubImageCategoyIds): 005 CubImageCategory.GetActiveMinors, as
-- udsp_CU_Get_CUB_FILES_CATEGORIES_Active_Minor for the image categories.
SELECT _CUB_IMAGES_CATEGORIES_Id, category_name, status, type, Mandatory FROM _CUB_IMAGES_CATEGORIES
WHERE status = 1 AND Mandatory = 0 ORDER BY category_name;
