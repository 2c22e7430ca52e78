-- udsp_GetParentObjects(@obj_id, @class_id): 005 Obj.GetParentObjects/ParentObjects: the objects above @obj_id
-- (relations not deleted, hierarchical or master as in the function GetParentObjects, so not the inheriting link
-- from an entry to its shadow copy; up through all levels, as Web's search for the web above a page's container needs),
-- of the class @class_id or of any class with 0 or 99 (99: every ancestor, as 013 index/adminIndex open the tree
-- along that path); the farthest first, so the direct parent comes last (006 Action takes the container as
-- ParentObjects(Count)).
WITH RECURSIVE up(obj_id, depth, rtype, rid) AS (
    SELECT r.parent_obj_id, 1, r.type, r.obj_relations_id FROM OBJ_RELATIONS r WHERE r.child_obj_id = @obj_id AND r.status < 9 AND r.type IN (1, 2)
    UNION
    SELECT r.parent_obj_id, up.depth + 1, r.type, r.obj_relations_id FROM OBJ_RELATIONS r INNER JOIN up ON r.child_obj_id = up.obj_id
    WHERE r.status < 9 AND r.type IN (1, 2) AND up.depth < 50)
SELECT o.obj_id, o.objname AS objName, o.obj_class_id
FROM OBJ o INNER JOIN (SELECT obj_id, MIN(depth) AS depth, MAX(rtype) AS rtype, MIN(rid) AS rid FROM up GROUP BY obj_id) a ON a.obj_id = o.obj_id
WHERE COALESCE(@class_id, 0) IN (0, 99) OR o.obj_class_id = @class_id
ORDER BY a.depth DESC, a.rtype, a.rid DESC;
