-- udsp_PROD_List_SpecificationList_ByType(@inProductVariantId, @inLanguageId)
-- (004 Product.Durations/Participators through ProductDataPool.VariantListByType): the specification values that the
-- product variant type @inProductVariantId offers, in their order, each with its type and its name in @inLanguageId.
SELECT v.PROD_Base_ProductVariant_Specification_id AS ProductVariant_SpecificationId,
    s.fk_PROD_code_Specification_Type_id AS SpecificationId, s.PROD_code_Specification_id AS ProductVariant_SpecificationValueId,
    n.specificationName AS Specification
FROM PROD_Base_ProductVariant_Specification v
INNER JOIN PROD_code_Specification s ON s.PROD_code_Specification_id = v.fk_PROD_code_Specification_id AND s.hide = 0
LEFT JOIN PROD_code_Specification_Name n ON n.fk_PROD_code_Specification_id = s.PROD_code_Specification_id AND n.fk_language_id = @inLanguageId
WHERE v.fk_PROD_Base_ProductVariant_Type_id = @inProductVariantId AND v.hide = 0
ORDER BY v.position;
