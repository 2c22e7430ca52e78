-- udsp_CU_Remove_CUB_IMAGES_IMAGES_CATEGORIES(@cub_images_categories_Id, @cub_images_Id): 005 CubImageCategory.RemoveCategory,
-- unlinks the category from the image.
DELETE FROM _CUB_IMAGES_IMAGES_CATEGORIES WHERE fk_CUB_IMAGES_Id = @cub_images_Id AND fk_CUB_IMAGES_CATEGORIES_Id = @cub_images_categories_Id;
