-- udsp_PROD_Select_Product_Image_By_ProductID_Language(@PROD_base_Product_Image_id, @fk_language_id)
-- (034 Model_PROD_base_Product_Image._Read(id, language)): the image when it was entered in @fk_language_id.
SELECT PROD_base_Product_Image_id, fk_PROD_base_Product_id, fk_PROD_code_ImageLangSetting_id, fk_language_id, ImageName, Description,
    position, active, date_Created, date_Modified, fk_Contact_Id_Created, fk_Contact_Id_Modified, hide
FROM PROD_base_Product_Image
WHERE hide = 0 AND PROD_base_Product_Image_id = @PROD_base_Product_Image_id AND fk_language_id = @fk_language_id;
