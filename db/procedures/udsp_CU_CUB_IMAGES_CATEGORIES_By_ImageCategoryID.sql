-- udsp_CU_CUB_IMAGES_CATEGORIES_By_ImageCategoryID(@cub_image_categories_Id): one image category (CubImageCategory.LoadByID).
SELECT _CUB_IMAGES_CATEGORIES_Id, category_name, status, type, Mandatory FROM _CUB_IMAGES_CATEGORIES
WHERE _CUB_IMAGES_CATEGORIES_Id = @cub_image_categories_Id;
