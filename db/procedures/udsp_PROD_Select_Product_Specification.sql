-- udsp_PROD_Select_Product_Specification(@PROD_base_Product_Specification_id, @fk_language_id)
-- (034 Model_PROD_base_Product_Specification._Read): one specification of a product, with the value's and its type's
-- names in @fk_language_id.
SELECT ps.PROD_base_Product_Specification_id, ps.fk_PROD_base_Product_id, ps.fk_PROD_code_Specification_id, ps.position, ps.active,
    s.fk_PROD_code_Specification_Type_id, sn.specificationName, tn.specificationTypeName,
    ps.date_Created, ps.date_Modified, ps.fk_Contact_Id_Created, ps.fk_Contact_Id_Modified, ps.hide
FROM PROD_base_Product_Specification ps
JOIN PROD_code_Specification s ON s.PROD_code_Specification_id = ps.fk_PROD_code_Specification_id
LEFT JOIN PROD_code_Specification_Name sn ON sn.fk_PROD_code_Specification_id = s.PROD_code_Specification_id AND sn.fk_language_id = @fk_language_id
LEFT JOIN PROD_code_Specification_Type_Name tn ON tn.fk_PROD_code_Specification_Type_id = s.fk_PROD_code_Specification_Type_id AND tn.fk_language_id = @fk_language_id
WHERE ps.hide = 0 AND ps.PROD_base_Product_Specification_id = @PROD_base_Product_Specification_id;
