-- udsp_PROD_Update_Product_Image(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_base_Product_Image_id OUTPUT, @fk_PROD_base_Product_id, @fk_PROD_code_ImageLangSetting_id, @ImageName, @Description, @position, @fk_language_id)
-- (034 Model_PROD_base_Product_Image._Update): the image's file, caption, language choice and position.
UPDATE PROD_base_Product_Image SET fk_PROD_base_Product_id = @fk_PROD_base_Product_id,
    fk_PROD_code_ImageLangSetting_id = COALESCE(@fk_PROD_code_ImageLangSetting_id, 0), fk_language_id = @fk_language_id,
    ImageName = @ImageName, Description = @Description, position = COALESCE(@position, 0), date_Modified = GETDATE(),
    fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_base_Product_Image_id = @PROD_base_Product_Image_id;
SELECT @PROD_base_Product_Image_id AS [@PROD_base_Product_Image_id];
