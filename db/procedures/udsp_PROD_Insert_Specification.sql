-- udsp_PROD_Insert_Specification(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_code_Specification_id OUTPUT, @fk_PROD_code_Specification_Type_id, @active, @PROD_code_Specification_Name_id OUTPUT, @fk_language_id, @specificationName)
-- (034 Model_PROD_code_Specification._Create): a new row with its name in @fk_language_id.
INSERT INTO PROD_code_Specification (fk_PROD_code_Specification_Type_id, active, date_Created, date_Modified, fk_Contact_Id_Created, fk_Contact_Id_Modified, hide)
VALUES (COALESCE(@fk_PROD_code_Specification_Type_id, 0), COALESCE(@active, 0), GETDATE(), GETDATE(), COALESCE(@fk_Contact_Id_Created, 0), COALESCE(@fk_Contact_Id_Modified, 0), 0);
SET @PROD_code_Specification_id = SCOPE_IDENTITY();
INSERT INTO PROD_code_Specification_Name (fk_PROD_code_Specification_id, fk_language_id, specificationName)
VALUES (@PROD_code_Specification_id, @fk_language_id, @specificationName);
SELECT @PROD_code_Specification_id AS [@PROD_code_Specification_id],
    (SELECT PROD_code_Specification_Name_id FROM PROD_code_Specification_Name WHERE fk_PROD_code_Specification_id = @PROD_code_Specification_id AND fk_language_id = @fk_language_id) AS [@PROD_code_Specification_Name_id];
