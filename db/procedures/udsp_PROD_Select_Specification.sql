-- udsp_PROD_Select_Specification(@PROD_code_Specification_id, @fk_language_id)
-- (034 Model_PROD_code_Specification._Read/_ReadAll): one row, or without an id every row that is not deleted, with its name in
-- @fk_language_id.
SELECT t.PROD_code_Specification_id, t.fk_PROD_code_Specification_Type_id, t.active, n.PROD_code_Specification_Name_id, n.fk_language_id, n.specificationName, (SELECT tn.specificationTypeName FROM PROD_code_Specification_Type_Name tn WHERE tn.fk_PROD_code_Specification_Type_id = t.fk_PROD_code_Specification_Type_id AND tn.fk_language_id = @fk_language_id) AS specificationTypeName,
    t.date_Created, t.date_Modified, t.fk_Contact_Id_Created, t.fk_Contact_Id_Modified, t.hide
FROM PROD_code_Specification t
INNER JOIN PROD_code_Specification_Name n ON n.fk_PROD_code_Specification_id = t.PROD_code_Specification_id AND n.fk_language_id = @fk_language_id
WHERE t.hide = 0 AND (@PROD_code_Specification_id IS NULL OR t.PROD_code_Specification_id = @PROD_code_Specification_id)
ORDER BY t.fk_PROD_code_Specification_Type_id, n.specificationName;
