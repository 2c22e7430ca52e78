-- udfn_CU_GetContentTitle_ObjId(@obj_id): 005 ContentPropertiesUtility.SaveCuContentTitle (029 Content/SaveProperties): the page's
-- title field, the nearest field (class 5) named "title" in the page's own containers (not in its sub pages), 0 when it has none.
WITH RECURSIVE t_args AS (SELECT @obj_id AS id),
t(obj_id, level, position) AS (
    SELECT id, 0, 0 FROM t_args
    UNION ALL
    SELECT r.child_obj_id, t.level + 1, r.position FROM t INNER JOIN OBJ_RELATIONS r ON r.parent_obj_id = t.obj_id AND r.type = 1 AND r.status < 9
    INNER JOIN OBJ o ON o.obj_id = r.child_obj_id AND o.obj_class_id <> 3 WHERE t.level < 100)
SELECT COALESCE((SELECT t.obj_id FROM t INNER JOIN OBJ o ON o.obj_id = t.obj_id WHERE o.obj_class_id = 5 AND o.objname = 'title' ORDER BY t.level, t.position LIMIT 1), 0)
