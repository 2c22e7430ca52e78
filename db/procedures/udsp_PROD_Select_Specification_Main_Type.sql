-- udsp_PROD_Select_Specification_Main_Type(@PROD_code_Specification_Main_Type_id, @fk_language_id)
-- (034 Model_PROD_code_Specification_Main_Type._Read): the main type, when not deleted, with its name in @fk_language_id.
SELECT t.PROD_code_Specification_Main_Type_id, t.active, n.PROD_code_Specification_Main_Type_Name_id, @fk_language_id AS fk_language_id, n.specificationMainTypeName
FROM PROD_code_Specification_Main_Type t
LEFT JOIN PROD_code_Specification_Main_Type_Name n ON n.fk_PROD_code_Specification_Main_Type_id = t.PROD_code_Specification_Main_Type_id
    AND n.fk_language_id = @fk_language_id
WHERE t.PROD_code_Specification_Main_Type_id = @PROD_code_Specification_Main_Type_id AND t.hide = 0;
