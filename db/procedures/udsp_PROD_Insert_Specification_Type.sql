-- udsp_PROD_Insert_Specification_Type(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_code_Specification_Type_id OUTPUT, @fk_PROD_code_Specification_Main_Type_id, @position, @active, @PROD_code_Specification_Type_Name_id OUTPUT, @fk_language_id, @specificationTypeName)
-- (034 Model_PROD_code_Specification_Type._Create): a new row with its name in @fk_language_id.
INSERT INTO PROD_code_Specification_Type (fk_PROD_code_Specification_Main_Type_id, position, active, date_Created, date_Modified, fk_Contact_Id_Created, fk_Contact_Id_Modified, hide)
VALUES (@fk_PROD_code_Specification_Main_Type_id, COALESCE(@position, 0), COALESCE(@active, 0), GETDATE(), GETDATE(), COALESCE(@fk_Contact_Id_Created, 0), COALESCE(@fk_Contact_Id_Modified, 0), 0);
SET @PROD_code_Specification_Type_id = SCOPE_IDENTITY();
INSERT INTO PROD_code_Specification_Type_Name (fk_PROD_code_Specification_Type_id, fk_language_id, specificationTypeName)
VALUES (@PROD_code_Specification_Type_id, @fk_language_id, @specificationTypeName);
SELECT @PROD_code_Specification_Type_id AS [@PROD_code_Specification_Type_id],
    (SELECT PROD_code_Specification_Type_Name_id FROM PROD_code_Specification_Type_Name WHERE fk_PROD_code_Specification_Type_id = @PROD_code_Specification_Type_id AND fk_language_id = @fk_language_id) AS [@PROD_code_Specification_Type_Name_id];
