-- udsp_PROD_Update_Download(@PROD_base_Download_id OUTPUT, @fk_PROD_code_Download_Type_id, @fk_PROD_code_DownloadLangSetting_id, @file, @icon, @position, @size, @link_obj_id, @fk_Contact_Id_Modified, @fk_Contact_Id_Created, @PROD_base_Download_Name_id OUTPUT, @fk_language_id, @Name, @hide)
-- (034 Model_PROD_base_Download._Update): the download's data and its name in @fk_language_id (added when that
-- language has none yet).
UPDATE PROD_base_Download SET fk_PROD_code_Download_Type_id = COALESCE(@fk_PROD_code_Download_Type_id, 0),
    fk_PROD_code_DownloadLangSetting_id = COALESCE(@fk_PROD_code_DownloadLangSetting_id, 0), file = @file, icon = @icon,
    position = COALESCE(@position, 0), size = COALESCE(@size, 0), link_obj_id = COALESCE(@link_obj_id, 0),
    date_Modified = GETDATE(), fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0), hide = COALESCE(@hide, 0)
WHERE PROD_base_Download_id = @PROD_base_Download_id;
IF EXISTS (SELECT 1 FROM PROD_base_Download_Name WHERE fk_PROD_base_Download_id = @PROD_base_Download_id AND fk_language_id = @fk_language_id)
    UPDATE PROD_base_Download_Name SET Name = @Name WHERE fk_PROD_base_Download_id = @PROD_base_Download_id AND fk_language_id = @fk_language_id
ELSE
    INSERT INTO PROD_base_Download_Name (fk_PROD_base_Download_id, fk_language_id, Name) VALUES (@PROD_base_Download_id, @fk_language_id, @Name);
SELECT @PROD_base_Download_id AS [@PROD_base_Download_id],
    (SELECT PROD_base_Download_Name_id FROM PROD_base_Download_Name
     WHERE fk_PROD_base_Download_id = @PROD_base_Download_id AND fk_language_id = @fk_language_id) AS [@PROD_base_Download_Name_id];
