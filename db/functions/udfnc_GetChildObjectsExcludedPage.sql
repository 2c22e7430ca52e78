-- udfnc_GetChildObjectsExcludedPage(@obj_id): 005 Obj.GetDirectChildObjects: GetChildObjects' rows below an object
-- that are not in another page: pages (class 3) and their subtrees left out.
WITH RECURSIVE ep_args AS (SELECT @obj_id AS id),
ep(obj_id, parent_id, type, status, position, level) AS (
    SELECT id, 0, 0, 0, 0, 0 FROM ep_args
    UNION ALL
    SELECT r.child_obj_id, r.parent_obj_id, r.type, r.status, r.position, ep.level + 1
    FROM ep INNER JOIN OBJ_RELATIONS r ON r.parent_obj_id = ep.obj_id AND r.type IN (1, 2)
    INNER JOIN OBJ c ON c.obj_id = r.child_obj_id AND c.obj_class_id <> 3
    WHERE ep.status < 9 AND ep.level < 100)
SELECT ep.obj_id, o.objname AS ObjName, o.obj_class_id, ep.parent_id, ep.type, ep.status, ep.position, ep.level,
       o.created, o.modified
FROM ep INNER JOIN OBJ o ON o.obj_id = ep.obj_id
WHERE ep.level > 0
ORDER BY ep.level, ep.position
