-- udsp_PROD_Select_Product_Specifications_List(@inProductTypeId, @inProd_ID, @inLanguageId)
-- (004 ProductDataPool.LoadProductSpecification): the product's specification values in their order: the type's
-- name and the value's, in @inLanguageId.
SELECT ps.fk_PROD_code_Specification_id, tn.specificationTypeName AS specificationName, sn.specificationName AS SpecificationValue,
    s.fk_PROD_code_Specification_Type_id
FROM PROD_base_Product_Specification ps
INNER JOIN PROD_code_Specification s ON s.PROD_code_Specification_id = ps.fk_PROD_code_Specification_id AND s.hide = 0
LEFT JOIN PROD_code_Specification_Name sn ON sn.fk_PROD_code_Specification_id = s.PROD_code_Specification_id AND sn.fk_language_id = @inLanguageId
LEFT JOIN PROD_code_Specification_Type_Name tn ON tn.fk_PROD_code_Specification_Type_id = s.fk_PROD_code_Specification_Type_id
    AND tn.fk_language_id = @inLanguageId
WHERE ps.fk_PROD_base_Product_id = @inProd_ID AND ps.hide = 0
ORDER BY ps.position;
