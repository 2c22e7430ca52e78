-- udsp_PROD_Update_Certificate(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_code_Certificate_id OUTPUT, @active, @PROD_code_Certificate_Name_id OUTPUT, @fk_language_id, @imageName, @certificateName, @position)
-- (034 Model_PROD_code_Certificate._Update): the row, and its name in @fk_language_id (added when that language has none yet).
UPDATE PROD_code_Certificate SET active = COALESCE(@active, 0), position = COALESCE(@position, 0), date_Modified = GETDATE(),
    fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_code_Certificate_id = @PROD_code_Certificate_id;
IF EXISTS (SELECT 1 FROM PROD_code_Certificate_Name WHERE fk_PROD_code_Certificate_id = @PROD_code_Certificate_id AND fk_language_id = @fk_language_id)
    UPDATE PROD_code_Certificate_Name SET imageName = @imageName, certificateName = @certificateName
    WHERE fk_PROD_code_Certificate_id = @PROD_code_Certificate_id AND fk_language_id = @fk_language_id;
ELSE
    INSERT INTO PROD_code_Certificate_Name (fk_PROD_code_Certificate_id, fk_language_id, imageName, certificateName)
    VALUES (@PROD_code_Certificate_id, @fk_language_id, @imageName, @certificateName);
SELECT @PROD_code_Certificate_id AS [@PROD_code_Certificate_id],
    (SELECT PROD_code_Certificate_Name_id FROM PROD_code_Certificate_Name WHERE fk_PROD_code_Certificate_id = @PROD_code_Certificate_id AND fk_language_id = @fk_language_id) AS [@PROD_code_Certificate_Name_id];
