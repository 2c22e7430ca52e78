-- udsp_PROD_Insert_Certificate(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_code_Certificate_id OUTPUT, @active, @PROD_code_Certificate_Name_id OUTPUT, @fk_language_id, @imageName, @certificateName, @position)
-- (034 Model_PROD_code_Certificate._Create): a new row with its name in @fk_language_id.
INSERT INTO PROD_code_Certificate (active, position, date_Created, date_Modified, fk_Contact_Id_Created, fk_Contact_Id_Modified, hide)
VALUES (COALESCE(@active, 0), COALESCE(@position, 0), GETDATE(), GETDATE(), COALESCE(@fk_Contact_Id_Created, 0), COALESCE(@fk_Contact_Id_Modified, 0), 0);
SET @PROD_code_Certificate_id = SCOPE_IDENTITY();
INSERT INTO PROD_code_Certificate_Name (fk_PROD_code_Certificate_id, fk_language_id, imageName, certificateName)
VALUES (@PROD_code_Certificate_id, @fk_language_id, @imageName, @certificateName);
SELECT @PROD_code_Certificate_id AS [@PROD_code_Certificate_id],
    (SELECT PROD_code_Certificate_Name_id FROM PROD_code_Certificate_Name WHERE fk_PROD_code_Certificate_id = @PROD_code_Certificate_id AND fk_language_id = @fk_language_id) AS [@PROD_code_Certificate_Name_id];
