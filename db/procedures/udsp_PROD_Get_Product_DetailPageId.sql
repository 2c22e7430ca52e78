-- udsp_PROD_Get_Product_DetailPageId(@inProdId, @inObjId, @in_PageType)
-- (004 ProductDataPool.LoadDetailPage): the product's detail page: a page holding a product object (class 71) whose
-- value is the product, in the web @inObjId (any web when 0); @in_PageType, when given, is the page's object name.
SELECT pg.obj_id FROM OBJ pg
INNER JOIN OBJ_RELATIONS r ON r.parent_obj_id = pg.obj_id
INNER JOIN OBJ po ON po.obj_id = r.child_obj_id AND po.obj_class_id = 71
INNER JOIN OBJ_PROP_VALUE v ON v.obj_id = po.obj_id AND v.obj_prop_field_id = 1 AND v.[value] = CAST(@inProdId AS TEXT)
WHERE pg.obj_class_id = 3 AND (COALESCE(@in_PageType, '') = '' OR pg.objname = @in_PageType)
    AND (COALESCE(@inObjId, 0) = 0 OR EXISTS (WITH RECURSIVE up(id) AS (SELECT pg.obj_id UNION SELECT rr.parent_obj_id FROM OBJ_RELATIONS rr
        INNER JOIN up ON rr.child_obj_id = up.id AND rr.type = 1) SELECT 1 FROM up WHERE up.id = @inObjId))
ORDER BY pg.obj_id
LIMIT 1;
