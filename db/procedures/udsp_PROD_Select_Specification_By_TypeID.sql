-- udsp_PROD_Select_Specification_By_TypeID(@type_id, @fk_language_id)
-- (034 Model_PROD_code_Specification._GetSpecificationByTypeID): the values of a specification type that are not
-- deleted, with their names in @fk_language_id.
SELECT s.PROD_code_Specification_id, s.fk_PROD_code_Specification_Type_id, s.active, n.specificationName
FROM PROD_code_Specification s
JOIN PROD_code_Specification_Name n ON n.fk_PROD_code_Specification_id = s.PROD_code_Specification_id AND n.fk_language_id = @fk_language_id
WHERE s.hide = 0 AND s.fk_PROD_code_Specification_Type_id = @type_id
ORDER BY n.specificationName;
