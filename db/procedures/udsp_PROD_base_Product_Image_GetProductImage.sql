-- udsp_PROD_base_Product_Image_GetProductImage(@inProduct_ID, @inLanguage_ID)
-- (004 ProductDataPool.LoadImages): the product's images for @inLanguage_ID (entered in it, or shown in all languages:
-- image language setting 1) in their order, with the folder of their first size (setting PROD_Image_Path_Size1).
SELECT i.ImageName, (SELECT cu_value FROM CU_SETTINGS WHERE cu_key = 'PROD_Image_Path_Size1') AS ImagePath, i.position, i.Description
FROM PROD_base_Product_Image i
WHERE i.fk_PROD_base_Product_id = @inProduct_ID AND i.hide = 0 AND i.active = 1
    AND (i.fk_language_id = @inLanguage_ID OR i.fk_PROD_code_ImageLangSetting_id = 1)
ORDER BY i.position;
