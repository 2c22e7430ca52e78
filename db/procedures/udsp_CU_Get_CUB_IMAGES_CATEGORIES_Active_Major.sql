-- udsp_CU_Get_CUB_IMAGES_CATEGORIES_Active_Major(): the active mandatory (major) image categories (CubImageCategory.GetActiveMajors).
SELECT _CUB_IMAGES_CATEGORIES_Id, category_name, status, type, Mandatory FROM _CUB_IMAGES_CATEGORIES
WHERE status = 1 AND Mandatory = 1 ORDER BY category_name;
