-- udsp_PROD_Get_Product_Configuration(@in_ProductId, @in_LanguageId)
-- (004 ProductDataPool.LoadConfiguration): the product's configurations (options) in their order, named in @in_LanguageId.
SELECT c.PROD_base_Product_Configuration_id AS ConfigurationId, n.Name, c.position AS Position
FROM PROD_base_Product_Configuration c
LEFT JOIN PROD_base_Product_Configuration_Name n ON n.fk_PROD_base_Product_Configuration_id = c.PROD_base_Product_Configuration_id
    AND n.fk_language_id = @in_LanguageId
WHERE c.fk_PROD_base_Product_id = @in_ProductId AND c.hide = 0
ORDER BY c.position;
