-- udsp_PROD_List_Product_SubPages(@in_pageId)
-- (004 ProductDataPool.ProductSubPagesId): the pages under the overview page @in_pageId in their order, each with the
-- product its product object (class 71) names (empty when it has none).
SELECT pg.obj_id AS PageId,
    IFNULL((SELECT v.[value] FROM OBJ_RELATIONS rp INNER JOIN OBJ po ON po.obj_id = rp.child_obj_id AND po.obj_class_id = 71
     INNER JOIN OBJ_PROP_VALUE v ON v.obj_id = po.obj_id AND v.obj_prop_field_id = 1
     WHERE rp.parent_obj_id = pg.obj_id LIMIT 1), '') AS ProductId
FROM OBJ_RELATIONS r
INNER JOIN OBJ pg ON pg.obj_id = r.child_obj_id AND pg.obj_class_id = 3
WHERE r.parent_obj_id = @in_pageId AND r.type = 1
ORDER BY r.position;
