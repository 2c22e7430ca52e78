-- udsp_PROD_Check_Exist_Specification_Type(@id, @lang_id, @name)
-- (034 Model_PROD_code_Specification_Type._IsExist): how many other rows (not @id, not deleted) have the name @name in language @lang_id.
SELECT COUNT(*) FROM PROD_code_Specification_Type t
INNER JOIN PROD_code_Specification_Type_Name n ON n.fk_PROD_code_Specification_Type_id = t.PROD_code_Specification_Type_id
WHERE t.hide = 0 AND t.PROD_code_Specification_Type_id <> COALESCE(@id, 0) AND n.fk_language_id = @lang_id AND n.specificationTypeName = @name;
