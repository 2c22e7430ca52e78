-- udsp_PROD_Insert_Download(@PROD_base_Download_id OUTPUT, @fk_PROD_code_Download_Type_id, @fk_PROD_code_DownloadLangSetting_id, @file, @icon, @position, @size, @link_obj_id, @fk_Contact_Id_Modified, @fk_Contact_Id_Created, @PROD_base_Download_Name_id OUTPUT, @fk_language_id, @Name, @hide)
-- (034 Model_PROD_base_Download._Create): a new download with its name in @fk_language_id.
INSERT INTO PROD_base_Download (fk_PROD_code_Download_Type_id, fk_PROD_code_DownloadLangSetting_id, file, icon, position, size,
    link_obj_id, date_Created, date_Modified, fk_Contact_Id_Created, fk_Contact_Id_Modified, hide)
VALUES (COALESCE(@fk_PROD_code_Download_Type_id, 0), COALESCE(@fk_PROD_code_DownloadLangSetting_id, 0), @file, @icon,
    COALESCE(@position, 0), COALESCE(@size, 0), COALESCE(@link_obj_id, 0), GETDATE(), GETDATE(),
    COALESCE(@fk_Contact_Id_Created, 0), COALESCE(@fk_Contact_Id_Modified, 0), COALESCE(@hide, 0));
SET @PROD_base_Download_id = SCOPE_IDENTITY();
INSERT INTO PROD_base_Download_Name (fk_PROD_base_Download_id, fk_language_id, Name) VALUES (@PROD_base_Download_id, @fk_language_id, @Name);
SELECT @PROD_base_Download_id AS [@PROD_base_Download_id], SCOPE_IDENTITY() AS [@PROD_base_Download_Name_id];
