-- udsp_PROD_Select_Product_OrderInformation_List(@intProductId, @inLanguageId)
-- (004 ProductDataPool.LoadOrderInformation): the product's order information in its order, with name and
-- description in @inLanguageId.
SELECT o.PROD_base_Product_OrderInformation_id AS Id, o.fk_PROD_base_Product_id AS BaseProductId, o.active AS Active,
    o.position AS Position, n.Name, n.Description
FROM PROD_base_Product_OrderInformation o
LEFT JOIN PROD_base_Product_OrderInformation_Name n ON n.fk_PROD_base_Product_OrderInformation_id = o.PROD_base_Product_OrderInformation_id
    AND n.fk_language_id = @inLanguageId
WHERE o.fk_PROD_base_Product_id = @intProductId AND o.hide = 0
ORDER BY o.position;
