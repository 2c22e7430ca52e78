-- udsp_CU_Get_CUB_IMAGES_CATEGORIES_All_Active_Minor(): 005 CubImageCategory.GetAllActiveMinors, the active image tags
-- (not mandatory).
SELECT _CUB_IMAGES_CATEGORIES_Id, category_name, status, type, Mandatory FROM _CUB_IMAGES_CATEGORIES
WHERE status = 1 AND Mandatory = 0 ORDER BY category_name;
