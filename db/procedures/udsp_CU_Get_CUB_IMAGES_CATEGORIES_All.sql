-- udsp_CU_Get_CUB_IMAGES_CATEGORIES_All(): every image category (CubImageCategory.GetAll, the category admin's grid).
SELECT _CUB_IMAGES_CATEGORIES_Id, category_name, status, type, Mandatory FROM _CUB_IMAGES_CATEGORIES
ORDER BY category_name;
