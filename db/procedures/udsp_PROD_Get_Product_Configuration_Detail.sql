-- udsp_PROD_Get_Product_Configuration_Detail(@in_ProductId, @in_LanguageId)
-- (004 ProductDataPool.LoadConfiguration, 005 ProductData): the values of the product's configurations in their
-- order, with their texts in @in_LanguageId.
SELECT d.fk_PROD_base_Product_Configuration_id AS ConfigurationId, d.PROD_base_Product_Configuration_Detail_id AS ConfigurationDetailId,
    n.ConfigurationDetailValue, d.FreeDefinition, d.OnStock, d.ImageName, n.ImageDescription, d.position AS Position
FROM PROD_base_Product_Configuration_Detail d
INNER JOIN PROD_base_Product_Configuration c ON c.PROD_base_Product_Configuration_id = d.fk_PROD_base_Product_Configuration_id AND c.hide = 0
LEFT JOIN PROD_base_Product_Configuration_Detail_Name n ON n.fk_PROD_base_Product_Configuration_Detail_id = d.PROD_base_Product_Configuration_Detail_id
    AND n.fk_language_id = @in_LanguageId
WHERE c.fk_PROD_base_Product_id = @in_ProductId AND d.hide = 0
ORDER BY c.position, d.position;
