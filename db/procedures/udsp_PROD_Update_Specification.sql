-- udsp_PROD_Update_Specification(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_code_Specification_id OUTPUT, @fk_PROD_code_Specification_Type_id, @active, @PROD_code_Specification_Name_id OUTPUT, @fk_language_id, @specificationName)
-- (034 Model_PROD_code_Specification._Update): the row, and its name in @fk_language_id (added when that language has none yet).
UPDATE PROD_code_Specification SET fk_PROD_code_Specification_Type_id = COALESCE(@fk_PROD_code_Specification_Type_id, 0), active = COALESCE(@active, 0), date_Modified = GETDATE(),
    fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_code_Specification_id = @PROD_code_Specification_id;
IF EXISTS (SELECT 1 FROM PROD_code_Specification_Name WHERE fk_PROD_code_Specification_id = @PROD_code_Specification_id AND fk_language_id = @fk_language_id)
    UPDATE PROD_code_Specification_Name SET specificationName = @specificationName
    WHERE fk_PROD_code_Specification_id = @PROD_code_Specification_id AND fk_language_id = @fk_language_id;
ELSE
    INSERT INTO PROD_code_Specification_Name (fk_PROD_code_Specification_id, fk_language_id, specificationName)
    VALUES (@PROD_code_Specification_id, @fk_language_id, @specificationName);
SELECT @PROD_code_Specification_id AS [@PROD_code_Specification_id],
    (SELECT PROD_code_Specification_Name_id FROM PROD_code_Specification_Name WHERE fk_PROD_code_Specification_id = @PROD_code_Specification_id AND fk_language_id = @fk_language_id) AS [@PROD_code_Specification_Name_id];
