-- udsp_PROD_Insert_Download_Type(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_code_Download_Type_id OUTPUT, @active, @PROD_code_Download_Type_Name_id OUTPUT, @fk_language_id, @downloadTypeName)
-- (034 Model_PROD_code_Download_Type._Create): a new download type with its name in @fk_language_id.
INSERT INTO PROD_code_Download_Type (active, date_Created, date_Modified, fk_Contact_Id_Created, fk_Contact_Id_Modified, hide)
VALUES (COALESCE(@active, 0), GETDATE(), GETDATE(), COALESCE(@fk_Contact_Id_Created, 0), COALESCE(@fk_Contact_Id_Modified, 0), 0);
SET @PROD_code_Download_Type_id = SCOPE_IDENTITY();
INSERT INTO PROD_code_Download_Type_Name (fk_PROD_code_Download_Type_id, fk_language_id, downloadTypeName)
VALUES (@PROD_code_Download_Type_id, @fk_language_id, @downloadTypeName);
SET @PROD_code_Download_Type_Name_id = SCOPE_IDENTITY();
SELECT @PROD_code_Download_Type_id AS [@PROD_code_Download_Type_id], @PROD_code_Download_Type_Name_id AS [@PROD_code_Download_Type_Name_id];
