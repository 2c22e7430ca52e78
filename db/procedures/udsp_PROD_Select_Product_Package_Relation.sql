-- udsp_PROD_Select_Product_Package_Relation(@in_Prod_ID)
-- (004 ProductDataPool.LoadPackageRelations): the products packaged with this one, in their order.
SELECT k.fk_PROD_base_Product_id_Package
FROM PROD_base_Product_Package k
INNER JOIN PROD_base_Product p ON p.PROD_base_Product_id = k.fk_PROD_base_Product_id_Package AND p.hide = 0
WHERE k.fk_PROD_base_Product_id = @in_Prod_ID AND k.hide = 0
ORDER BY k.position;
