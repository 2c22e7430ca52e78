-- udsp_PROD_Update_Specification_Main_Type(@PROD_code_Specification_Main_Type_id OUTPUT, @active, @fk_Contact_Id_Modified, @fk_Contact_Id_Created, @PROD_code_Specification_Main_Type_Name_id OUTPUT, @fk_language_id, @specificationMainTypeName, @hide)
-- (034 Model_PROD_code_Specification_Main_Type._Update): the main type and its name in @fk_language_id (added when
-- that language has none yet).
UPDATE PROD_code_Specification_Main_Type SET active = COALESCE(@active, 1), date_Modified = GETDATE(),
    fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0), hide = COALESCE(@hide, 0)
WHERE PROD_code_Specification_Main_Type_id = @PROD_code_Specification_Main_Type_id;
IF EXISTS (SELECT 1 FROM PROD_code_Specification_Main_Type_Name WHERE fk_PROD_code_Specification_Main_Type_id = @PROD_code_Specification_Main_Type_id AND fk_language_id = @fk_language_id)
    UPDATE PROD_code_Specification_Main_Type_Name SET specificationMainTypeName = @specificationMainTypeName
    WHERE fk_PROD_code_Specification_Main_Type_id = @PROD_code_Specification_Main_Type_id AND fk_language_id = @fk_language_id
ELSE
    INSERT INTO PROD_code_Specification_Main_Type_Name (fk_PROD_code_Specification_Main_Type_id, fk_language_id, specificationMainTypeName)
    VALUES (@PROD_code_Specification_Main_Type_id, @fk_language_id, @specificationMainTypeName);
SELECT @PROD_code_Specification_Main_Type_id AS [@PROD_code_Specification_Main_Type_id],
    (SELECT PROD_code_Specification_Main_Type_Name_id FROM PROD_code_Specification_Main_Type_Name
     WHERE fk_PROD_code_Specification_Main_Type_id = @PROD_code_Specification_Main_Type_id AND fk_language_id = @fk_language_id) AS [@PROD_code_Specification_Main_Type_Name_id];
