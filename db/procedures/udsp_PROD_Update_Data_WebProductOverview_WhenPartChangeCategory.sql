-- udsp_PROD_Update_Data_WebProductOverview_WhenPartChangeCategory(@ObjPartId, @UserId): 013 product_categories.aspx,
-- after the part @ObjPartId got other product categories: on each web that holds positions for the part, the products
-- newly in its categories follow the last position (by product id), and the positions of the products no longer in
-- them are dropped (the part's products as udsp_PROD_Data_WebProductOverview_GetListIDs lists them).
INSERT INTO PROD_Data_WebProductOverview (ObjWebId, ObjPartId, ProductId, Position, modified_by, modified)
SELECT w.ObjWebId, @ObjPartId, n.ProductId, w.LastPosition + ROW_NUMBER() OVER (PARTITION BY w.ObjWebId ORDER BY n.ProductId),
    @UserId, CURRENT_TIMESTAMP
FROM (SELECT ObjWebId, MAX(COALESCE(Position, 0)) AS LastPosition FROM PROD_Data_WebProductOverview
      WHERE ObjPartId = @ObjPartId GROUP BY ObjWebId) w
INNER JOIN (SELECT DISTINCT pc.fk_PROD_base_Product_id AS ProductId FROM PROD_base_Product_Category pc
    INNER JOIN PROD_base_Product p ON p.PROD_base_Product_id = pc.fk_PROD_base_Product_id AND p.hide = 0 AND p.active = 1
    INNER JOIN PROD_Base_Object_Category oc ON oc.fk_PROD_base_Category_id = pc.fk_PROD_base_Category_id
    WHERE oc.fk_obj_id = @ObjPartId AND pc.hide = 0) n
  ON n.ProductId NOT IN (SELECT ProductId FROM PROD_Data_WebProductOverview WHERE ObjWebId = w.ObjWebId AND ObjPartId = @ObjPartId);
DELETE FROM PROD_Data_WebProductOverview
WHERE ObjPartId = @ObjPartId AND ProductId NOT IN (SELECT pc.fk_PROD_base_Product_id FROM PROD_base_Product_Category pc
    INNER JOIN PROD_base_Product p ON p.PROD_base_Product_id = pc.fk_PROD_base_Product_id AND p.hide = 0 AND p.active = 1
    INNER JOIN PROD_Base_Object_Category oc ON oc.fk_PROD_base_Category_id = pc.fk_PROD_base_Category_id
    WHERE oc.fk_obj_id = @ObjPartId AND pc.hide = 0);
