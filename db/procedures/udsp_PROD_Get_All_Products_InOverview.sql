-- udsp_PROD_Get_All_Products_InOverview(@inContainerId)
-- (004 ProductDataPool.GetProductIds): the active products of the categories that the CU object @inContainerId shows.
SELECT DISTINCT pc.fk_PROD_base_Product_id
FROM PROD_base_Product_Category pc
INNER JOIN PROD_Base_Object_Category oc ON oc.fk_PROD_base_Category_id = pc.fk_PROD_base_Category_id AND oc.fk_obj_id = @inContainerId
INNER JOIN PROD_base_Product p ON p.PROD_base_Product_id = pc.fk_PROD_base_Product_id AND p.hide = 0 AND p.active = 1
WHERE pc.hide = 0
ORDER BY pc.fk_PROD_base_Product_id;
