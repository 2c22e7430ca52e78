-- udsp_PROD_Select_Product_Image(@PROD_base_Product_Image_id)
-- (034 Model_PROD_base_Product_Image._Read): one image of a product.
SELECT PROD_base_Product_Image_id, fk_PROD_base_Product_id, fk_PROD_code_ImageLangSetting_id, fk_language_id, ImageName, Description,
    position, active, date_Created, date_Modified, fk_Contact_Id_Created, fk_Contact_Id_Modified, hide
FROM PROD_base_Product_Image
WHERE hide = 0 AND PROD_base_Product_Image_id = @PROD_base_Product_Image_id;
