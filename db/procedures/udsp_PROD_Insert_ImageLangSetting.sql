-- udsp_PROD_Insert_ImageLangSetting(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_code_ImageLangSetting_id OUTPUT, @active, @PROD_code_ImageLangSetting_Name_id OUTPUT, @fk_language_id, @ImageLangSetting_Name, @position)
-- (034 Model_PROD_code_ImageLangSetting._Create): a new image language setting with its name in @fk_language_id.
INSERT INTO PROD_code_ImageLangSetting (position, active, date_Created, date_Modified, fk_Contact_Id_Created, fk_Contact_Id_Modified, hide)
VALUES (COALESCE(@position, 0), COALESCE(@active, 1), GETDATE(), GETDATE(), COALESCE(@fk_Contact_Id_Created, 0),
    COALESCE(@fk_Contact_Id_Modified, 0), COALESCE(@hide, 0));
SET @PROD_code_ImageLangSetting_id = SCOPE_IDENTITY();
INSERT INTO PROD_code_ImageLangSetting_Name (fk_PROD_code_ImageLangSetting_id, fk_language_id, ImageLangSetting_Name)
VALUES (@PROD_code_ImageLangSetting_id, @fk_language_id, @ImageLangSetting_Name);
SELECT @PROD_code_ImageLangSetting_id AS [@PROD_code_ImageLangSetting_id], SCOPE_IDENTITY() AS [@PROD_code_ImageLangSetting_Name_id];
