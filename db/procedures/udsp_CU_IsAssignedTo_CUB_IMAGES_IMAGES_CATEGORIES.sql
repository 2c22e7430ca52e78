-- udsp_CU_IsAssignedTo_CUB_IMAGES_IMAGES_CATEGORIES(@cub_images_Id, @cub_images_categories_Id): 005
-- CubImageCategory.IsAssignedToCubImage, how often the category is linked to the image.
SELECT COUNT(*) FROM _CUB_IMAGES_IMAGES_CATEGORIES WHERE fk_CUB_IMAGES_Id = @cub_images_Id AND fk_CUB_IMAGES_CATEGORIES_Id = @cub_images_categories_Id;
