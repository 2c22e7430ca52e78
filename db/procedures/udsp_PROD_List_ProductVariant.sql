-- udsp_PROD_List_ProductVariant(@inProductId, @inLanguageId)
-- (004 ProductDataPool.LoadProductVariants): the variants of the main product @inProductId in their order, each with
-- its own values (ids) of the specification types 28 (duration) and 27 (participants), empty when it has none.
SELECT p.PROD_base_Product_id AS product_id,
    COALESCE((SELECT CAST(s.PROD_code_Specification_id AS TEXT) FROM PROD_base_Product_Specification ps
        INNER JOIN PROD_code_Specification s ON s.PROD_code_Specification_id = ps.fk_PROD_code_Specification_id
        WHERE ps.fk_PROD_base_Product_id = p.PROD_base_Product_id AND ps.hide = 0 AND s.fk_PROD_code_Specification_Type_id = 28 LIMIT 1), '') AS DurationKey,
    COALESCE((SELECT CAST(s.PROD_code_Specification_id AS TEXT) FROM PROD_base_Product_Specification ps
        INNER JOIN PROD_code_Specification s ON s.PROD_code_Specification_id = ps.fk_PROD_code_Specification_id
        WHERE ps.fk_PROD_base_Product_id = p.PROD_base_Product_id AND ps.hide = 0 AND s.fk_PROD_code_Specification_Type_id = 27 LIMIT 1), '') AS ParticipatorKey
FROM PROD_base_Product p
WHERE p.fk_PROD_Base_Product_id_MainProduct_byVariant = @inProductId AND p.hide = 0
ORDER BY p.position, p.PROD_base_Product_id;
