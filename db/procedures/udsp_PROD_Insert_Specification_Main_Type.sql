-- udsp_PROD_Insert_Specification_Main_Type(@PROD_code_Specification_Main_Type_id OUTPUT, @active, @fk_Contact_Id_Modified, @fk_Contact_Id_Created, @PROD_code_Specification_Main_Type_Name_id OUTPUT, @fk_language_id, @specificationMainTypeName, @hide)
-- (034 Model_PROD_code_Specification_Main_Type._Create): a new main type with its name in @fk_language_id.
INSERT INTO PROD_code_Specification_Main_Type (active, date_Created, date_Modified, fk_Contact_Id_Created, fk_Contact_Id_Modified, hide)
VALUES (COALESCE(@active, 1), GETDATE(), GETDATE(), COALESCE(@fk_Contact_Id_Created, 0), COALESCE(@fk_Contact_Id_Modified, 0), COALESCE(@hide, 0));
SET @PROD_code_Specification_Main_Type_id = SCOPE_IDENTITY();
INSERT INTO PROD_code_Specification_Main_Type_Name (fk_PROD_code_Specification_Main_Type_id, fk_language_id, specificationMainTypeName)
VALUES (@PROD_code_Specification_Main_Type_id, @fk_language_id, @specificationMainTypeName);
SELECT @PROD_code_Specification_Main_Type_id AS [@PROD_code_Specification_Main_Type_id], SCOPE_IDENTITY() AS [@PROD_code_Specification_Main_Type_Name_id];
