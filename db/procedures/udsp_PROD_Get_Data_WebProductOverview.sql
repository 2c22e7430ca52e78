-- udsp_PROD_Get_Data_WebProductOverview(@ObjWebId, @ObjPartId, @LanguageId, @IsAscending, @SortBy, @AllowPositionSetting, @UserId)
-- 005 WebProductOverviewDto (039's editor, a product list element of class 74): the part's products in the order that
-- udsp_PROD_Data_WebProductOverview_GetListIDs gives the public page, with their positions on the web (NULL: none).
SELECT COALESCE(w.WebProductOverviewId, 0) AS WebProductOverviewId, @ObjWebId AS ObjWebId, @ObjPartId AS ObjPartId,
    p.PROD_base_Product_id AS ProductId, w.Position, COALESCE(p.product_nr, '') AS ProductNr, COALESCE(n.product_name, '') AS ProductName
FROM PROD_base_Product p
LEFT JOIN PROD_base_Product_Name n ON n.fk_PROD_base_Product_id = p.PROD_base_Product_id AND n.fk_language_id = @LanguageId
LEFT JOIN PROD_Data_WebProductOverview w ON w.ObjWebId = @ObjWebId AND w.ObjPartId = @ObjPartId AND w.ProductId = p.PROD_base_Product_id
WHERE p.hide = 0 AND p.active = 1 AND p.PROD_base_Product_id IN (SELECT pc.fk_PROD_base_Product_id FROM PROD_base_Product_Category pc
    INNER JOIN PROD_Base_Object_Category oc ON oc.fk_PROD_base_Category_id = pc.fk_PROD_base_Category_id
    WHERE oc.fk_obj_id = @ObjPartId AND pc.hide = 0)
ORDER BY CASE WHEN @IsAscending = 0 THEN NULL ELSE CASE WHEN LOWER(@SortBy) IN ('name', 'product_name') THEN n.product_name WHEN LOWER(@SortBy) IN ('nr', 'product_nr') THEN p.product_nr END END,
    CASE WHEN @IsAscending = 0 THEN CASE WHEN LOWER(@SortBy) IN ('name', 'product_name') THEN n.product_name WHEN LOWER(@SortBy) IN ('nr', 'product_nr') THEN p.product_nr END END DESC, p.PROD_base_Product_id;
