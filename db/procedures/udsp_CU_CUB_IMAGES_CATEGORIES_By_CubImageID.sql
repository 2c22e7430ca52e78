-- udsp_CU_CUB_IMAGES_CATEGORIES_By_CubImageID(@cub_images_Id): 005 CubImageCategory.GetByCubImage, the categories linked
-- to the image of _CUB_IMAGES.
SELECT c._CUB_IMAGES_CATEGORIES_Id, c.category_name, c.status, c.type, c.Mandatory FROM _CUB_IMAGES_CATEGORIES c
WHERE c._CUB_IMAGES_CATEGORIES_Id IN (SELECT fk_CUB_IMAGES_CATEGORIES_Id FROM _CUB_IMAGES_IMAGES_CATEGORIES WHERE fk_CUB_IMAGES_Id = @cub_images_Id)
ORDER BY c.category_name;
