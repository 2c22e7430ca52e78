-- GetParentObjects(@include_self, @obj_id): 005's and 036's ancestors of an object (the web of an object, the newsletter
-- of a mail, the pages above a file): one row per relation above it that is not deleted (status < 9), hierarchical
-- (type 1) or master (type 2), the parent as obj_id with child_id and the relation's type, status, position and level
-- (1 = direct parent), nearest first. With @include_self = 1 the object itself comes first (level 0, child_id 0).
WITH RECURSIVE gp_args AS (SELECT @include_self AS self, @obj_id AS id),
gp(obj_id, child_id, type, status, position, level) AS (
    SELECT id, 0, 0, 0, 0, 0 FROM gp_args
    UNION ALL
    SELECT r.parent_obj_id, r.child_obj_id, r.type, r.status, r.position, gp.level + 1
    FROM gp INNER JOIN OBJ_RELATIONS r ON r.child_obj_id = gp.obj_id AND r.type IN (1, 2) AND r.status < 9
    WHERE gp.level < 100)
SELECT gp.obj_id, o.objname AS ObjName, o.obj_class_id, gp.child_id, gp.obj_id AS parent_id, gp.type, gp.status,
       gp.position, gp.level, o.caption, o.created, o.modified
FROM gp INNER JOIN OBJ o ON o.obj_id = gp.obj_id, gp_args
WHERE gp.level > 0 OR gp_args.self = 1
ORDER BY gp.level
