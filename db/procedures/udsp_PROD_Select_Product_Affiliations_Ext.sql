-- udsp_PROD_Select_Product_Affiliations_Ext(@in_Prod_ID)
-- (004 ProductDataPool.LoadAffiliations): the products that have this one as their accessory.
SELECT DISTINCT a.fk_PROD_base_Product_id
FROM PROD_base_Product_Accessories a
INNER JOIN PROD_base_Product p ON p.PROD_base_Product_id = a.fk_PROD_base_Product_id AND p.hide = 0
WHERE a.fk_PROD_base_Product_id_Accessories = @in_Prod_ID AND a.hide = 0
ORDER BY a.fk_PROD_base_Product_id;
