-- udsp_PROD_Update_ImageLangSetting(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_code_ImageLangSetting_id OUTPUT, @active, @PROD_code_ImageLangSetting_Name_id OUTPUT, @fk_language_id, @ImageLangSetting_Name, @position)
-- (034 Model_PROD_code_ImageLangSetting._Update): the setting and its name in @fk_language_id (added when that
-- language has none yet).
UPDATE PROD_code_ImageLangSetting SET position = COALESCE(@position, 0), active = COALESCE(@active, 1), date_Modified = GETDATE(),
    fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0), hide = COALESCE(@hide, 0)
WHERE PROD_code_ImageLangSetting_id = @PROD_code_ImageLangSetting_id;
IF EXISTS (SELECT 1 FROM PROD_code_ImageLangSetting_Name WHERE fk_PROD_code_ImageLangSetting_id = @PROD_code_ImageLangSetting_id AND fk_language_id = @fk_language_id)
    UPDATE PROD_code_ImageLangSetting_Name SET ImageLangSetting_Name = @ImageLangSetting_Name
    WHERE fk_PROD_code_ImageLangSetting_id = @PROD_code_ImageLangSetting_id AND fk_language_id = @fk_language_id
ELSE
    INSERT INTO PROD_code_ImageLangSetting_Name (fk_PROD_code_ImageLangSetting_id, fk_language_id, ImageLangSetting_Name)
    VALUES (@PROD_code_ImageLangSetting_id, @fk_language_id, @ImageLangSetting_Name);
SELECT @PROD_code_ImageLangSetting_id AS [@PROD_code_ImageLangSetting_id],
    (SELECT PROD_code_ImageLangSetting_Name_id FROM PROD_code_ImageLangSetting_Name
     WHERE fk_PROD_code_ImageLangSetting_id = @PROD_code_ImageLangSetting_id AND fk_language_id = @fk_language_id) AS [@PROD_code_ImageLangSetting_Name_id];
