-- udsp_PROD_Update_Download_Type(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_code_Download_Type_id OUTPUT, @active, @PROD_code_Download_Type_Name_id OUTPUT, @fk_language_id, @downloadTypeName)
-- (034 Model_PROD_code_Download_Type._Update): the status, and the name in @fk_language_id (added when that
-- language has none yet).
UPDATE PROD_code_Download_Type SET active = COALESCE(@active, 0), date_Modified = GETDATE(),
    fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_code_Download_Type_id = @PROD_code_Download_Type_id;
IF EXISTS (SELECT 1 FROM PROD_code_Download_Type_Name WHERE fk_PROD_code_Download_Type_id = @PROD_code_Download_Type_id AND fk_language_id = @fk_language_id)
    UPDATE PROD_code_Download_Type_Name SET downloadTypeName = @downloadTypeName
    WHERE fk_PROD_code_Download_Type_id = @PROD_code_Download_Type_id AND fk_language_id = @fk_language_id;
ELSE
    INSERT INTO PROD_code_Download_Type_Name (fk_PROD_code_Download_Type_id, fk_language_id, downloadTypeName)
    VALUES (@PROD_code_Download_Type_id, @fk_language_id, @downloadTypeName);
SELECT @PROD_code_Download_Type_id AS [@PROD_code_Download_Type_id],
    (SELECT PROD_code_Download_Type_Name_id FROM PROD_code_Download_Type_Name
     WHERE fk_PROD_code_Download_Type_id = @PROD_code_Download_Type_id AND fk_language_id = @fk_language_id) AS [@PROD_code_Download_Type_Name_id];
