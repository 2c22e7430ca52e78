-- udsp_GetAllTree(@langId, @contactId): the CU navigation tree (005 IndexTree.LoadAllTree for 013 index.aspx): first
-- the webs (the root's children, level 1), then all their descendants over hierarchical relations that are not
-- deleted (level 2 and deeper), each with its caption in @langId (else OBJ.caption). @contactId is not used: every
-- user sees the whole tree.
SELECT o.obj_id, o.objname AS ObjName, r.parent_obj_id AS parent_id, 1 AS level,
       COALESCE((SELECT v.[value] FROM OBJ_PROP_VALUE v INNER JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id
                 WHERE v.obj_id = o.obj_id AND f.propertyname = 'Caption' AND v.language_id = @langId), o.caption) AS Caption,
       r.position, o.obj_class_id, r.type AS Type, r.status AS Status, '' AS Navigable, '' AS Mask, o.Status_Obj,
       '' AS Visible, '' AS openInCUNavi, NULL AS AllowDragNDrop
FROM OBJ_RELATIONS r
INNER JOIN OBJ root ON root.obj_id = r.parent_obj_id AND root.obj_class_id = 0
INNER JOIN OBJ o ON o.obj_id = r.child_obj_id
WHERE r.type = 1 AND r.status <> 9
ORDER BY r.position, o.obj_id;
WITH RECURSIVE tree(obj_id, parent_id, level, position, type, status) AS (
    SELECT r.child_obj_id, r.parent_obj_id, 2, r.position, r.type, r.status
    FROM OBJ_RELATIONS r
    INNER JOIN OBJ_RELATIONS w ON w.child_obj_id = r.parent_obj_id AND w.type = 1 AND w.status <> 9
    INNER JOIN OBJ root ON root.obj_id = w.parent_obj_id AND root.obj_class_id = 0
    WHERE r.type = 1 AND r.status <> 9
    UNION ALL
    SELECT r.child_obj_id, r.parent_obj_id, t.level + 1, r.position, r.type, r.status
    FROM OBJ_RELATIONS r INNER JOIN tree t ON r.parent_obj_id = t.obj_id
    WHERE r.type = 1 AND r.status <> 9 AND t.level < 30
)
SELECT o.obj_id, o.objname AS ObjName, t.parent_id, t.level,
       COALESCE((SELECT v.[value] FROM OBJ_PROP_VALUE v INNER JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id
                 WHERE v.obj_id = o.obj_id AND f.propertyname = 'Caption' AND v.language_id = @langId), o.caption) AS Caption,
       t.position, o.obj_class_id, t.type AS Type, t.status AS Status, '' AS Navigable, '' AS Mask, o.Status_Obj,
       '' AS Visible, '' AS openInCUNavi, NULL AS AllowDragNDrop
FROM tree t INNER JOIN OBJ o ON o.obj_id = t.obj_id
ORDER BY t.level, t.parent_id, t.position, o.obj_id;
