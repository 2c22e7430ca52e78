-- udsp_CU_Set_CUB_IMAGES_IMAGES_CATEGORIES(@cub_images_categories_Id, @cub_images_Id): 005 CubImageCategory.SetCategory,
-- links the category to the image of _CUB_IMAGES (once).
INSERT INTO _CUB_IMAGES_IMAGES_CATEGORIES (fk_CUB_IMAGES_Id, fk_CUB_IMAGES_CATEGORIES_Id)
SELECT @cub_images_Id, @cub_images_categories_Id
WHERE NOT EXISTS (SELECT 1 FROM _CUB_IMAGES_IMAGES_CATEGORIES
                  WHERE fk_CUB_IMAGES_Id = @cub_images_Id AND fk_CUB_IMAGES_CATEGORIES_Id = @cub_images_categories_Id);
