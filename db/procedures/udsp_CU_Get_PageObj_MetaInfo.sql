-- udsp_CU_Get_PageObj_MetaInfo(@ObjId): the editor XML's META_PAGES (002 ObjectXmlService, 029 Xml/GenerateEditor): the page and the pages above it up to the web, each a page_obj with its level (the page 0), class, relation type and status, and parent. One row, one XML text column (ExecuteXmlReader).
WITH RECURSIVE up(obj_id, parent_id, type, status, level) AS (
    SELECT @ObjId, COALESCE((SELECT parent_obj_id FROM OBJ_RELATIONS WHERE child_obj_id = @ObjId AND status < 9 AND type = 1 ORDER BY obj_relations_id LIMIT 1), 0),
        COALESCE((SELECT type FROM OBJ_RELATIONS WHERE child_obj_id = @ObjId AND status < 9 AND type = 1 ORDER BY obj_relations_id LIMIT 1), 0),
        COALESCE((SELECT status FROM OBJ_RELATIONS WHERE child_obj_id = @ObjId AND status < 9 AND type = 1 ORDER BY obj_relations_id LIMIT 1), 0), 0
    UNION ALL
    SELECT r.parent_obj_id, COALESCE((SELECT p.parent_obj_id FROM OBJ_RELATIONS p WHERE p.child_obj_id = r.parent_obj_id AND p.status < 9 AND p.type = 1 ORDER BY p.obj_relations_id LIMIT 1), 0),
        r.type, r.status, u.level + 1
    FROM up u JOIN OBJ_RELATIONS r ON r.child_obj_id = u.obj_id AND r.parent_obj_id = u.parent_id AND r.status < 9 AND r.type = 1 WHERE u.level < 50)
SELECT '<META_PAGES>' || COALESCE((SELECT GROUP_CONCAT('<page_obj id="' || o.obj_id || '" objName="' || REPLACE(REPLACE(REPLACE(REPLACE(COALESCE(o.objname, ''), '&', '&amp;'), '<', '&lt;'), '>', '&gt;'), '"', '&quot;') || '" level="' || u.level || '" obj_class_id="' || o.obj_class_id
    || '" status="' || u.status || '" type="' || u.type || '" parent_id="' || u.parent_id || '" />', '') FROM up u JOIN OBJ o ON o.obj_id = u.obj_id), '') || '</META_PAGES>';
