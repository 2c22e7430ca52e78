-- udsp_PROD_Data_WebProductOverview_GetListIDs(@in_objId_Web, @in_objId_Part, @in_fk_LanguageId, @in_isAscending, @in_sortBy, @in_allowPositionSetting)
-- (004 ProductDataPool.GetWebProductOverview): the active products of the categories that the CU object @in_objId_Part
-- shows (PROD_Base_Object_Category), sorted by @in_sortBy (name or nr; else the product id), ascending unless
-- @in_isAscending is 0.
SELECT p.PROD_base_Product_id
FROM PROD_base_Product p
LEFT JOIN PROD_base_Product_Name n ON n.fk_PROD_base_Product_id = p.PROD_base_Product_id AND n.fk_language_id = @in_fk_LanguageId
WHERE p.hide = 0 AND p.active = 1 AND p.PROD_base_Product_id IN (SELECT pc.fk_PROD_base_Product_id FROM PROD_base_Product_Category pc
    INNER JOIN PROD_Base_Object_Category oc ON oc.fk_PROD_base_Category_id = pc.fk_PROD_base_Category_id
    WHERE oc.fk_obj_id = @in_objId_Part AND pc.hide = 0)
ORDER BY CASE WHEN @in_isAscending = 0 THEN NULL ELSE CASE WHEN LOWER(@in_sortBy) IN ('name', 'product_name') THEN n.product_name WHEN LOWER(@in_sortBy) IN ('nr', 'product_nr') THEN p.product_nr END END,
    CASE WHEN @in_isAscending = 0 THEN CASE WHEN LOWER(@in_sortBy) IN ('name', 'product_name') THEN n.product_name WHEN LOWER(@in_sortBy) IN ('nr', 'product_nr') THEN p.product_nr END END DESC, p.PROD_base_Product_id;
