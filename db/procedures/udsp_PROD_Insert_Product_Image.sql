-- udsp_PROD_Insert_Product_Image(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_base_Product_Image_id OUTPUT, @fk_PROD_base_Product_id, @fk_PROD_code_ImageLangSetting_id, @ImageName, @Description, @position, @fk_language_id)
-- (034 Model_PROD_base_Product_Image._Create): an image of the product in language @fk_language_id.
INSERT INTO PROD_base_Product_Image (fk_PROD_base_Product_id, fk_PROD_code_ImageLangSetting_id, fk_language_id, ImageName, Description,
    position, active, date_Created, date_Modified, fk_Contact_Id_Created, fk_Contact_Id_Modified, hide)
VALUES (@fk_PROD_base_Product_id, COALESCE(@fk_PROD_code_ImageLangSetting_id, 0), @fk_language_id, @ImageName, @Description,
    COALESCE(@position, 0), 1, GETDATE(), GETDATE(), COALESCE(@fk_Contact_Id_Created, 0), COALESCE(@fk_Contact_Id_Modified, 0), 0);
SELECT SCOPE_IDENTITY() AS [@PROD_base_Product_Image_id];
