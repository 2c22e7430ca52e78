-- udsp_PROD_Select_Product_Image_By_Product_ID(@product_id, @fk_language_id)
-- (034 Model_PROD_base_Product_Image._GetImageByProductID): a product's images in language @fk_language_id, in
-- their order.
SELECT PROD_base_Product_Image_id, fk_PROD_base_Product_id, fk_PROD_code_ImageLangSetting_id, fk_language_id, ImageName, Description,
    position, active, date_Created, date_Modified, fk_Contact_Id_Created, fk_Contact_Id_Modified, hide
FROM PROD_base_Product_Image
WHERE hide = 0 AND fk_PROD_base_Product_id = @product_id AND fk_language_id = @fk_language_id
ORDER BY position, PROD_base_Product_Image_id;
