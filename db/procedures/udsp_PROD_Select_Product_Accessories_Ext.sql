-- udsp_PROD_Select_Product_Accessories_Ext(@inProduct_ID, @inLanguage_ID)
-- (004 ProductDataPool.LoadAccessories): the product's accessories that are not deleted, in their order.
SELECT a.fk_PROD_base_Product_id_Accessories, a.fk_PROD_base_Category_id, a.position
FROM PROD_base_Product_Accessories a
INNER JOIN PROD_base_Product p ON p.PROD_base_Product_id = a.fk_PROD_base_Product_id_Accessories AND p.hide = 0
WHERE a.fk_PROD_base_Product_id = @inProduct_ID AND a.hide = 0
ORDER BY a.position;
