-- GetChildObjects(@include_self, @obj_id): 005's subtree of an object (Obj.GetChildObjects, FileUpload, history, copy):
-- one row per relation below it, hierarchical (type 1) or master (type 2), each child with its parent_id and the
-- relation's type, status, position and level (1 = direct child), nearest first; parentPosition is the position of the
-- parent's own relation. Deleted relations (status 9) come back as rows, but their subtree does not; callers filter on
-- type and status. With @include_self = 1 the object itself comes first (level 0, type 0, status 0). Deeper than 100
-- levels (a relation cycle) the call fails, as SQL Server's recursion limit makes it (013's RelationInspector looks for
-- that error): SQLite has no RAISE outside triggers, so a row at level 101 overflows abs().
WITH RECURSIVE gc_args AS (SELECT @include_self AS self, @obj_id AS id),
gc(obj_id, parent_id, type, status, position, level, parentPosition) AS (
    SELECT id, 0, 0, 0, 0, 0, 0 FROM gc_args
    UNION ALL
    SELECT r.child_obj_id, r.parent_obj_id, r.type, r.status, r.position, gc.level + 1, gc.position
    FROM gc INNER JOIN OBJ_RELATIONS r ON r.parent_obj_id = gc.obj_id AND r.type IN (1, 2)
    WHERE gc.status < 9 AND gc.level <= 100)
SELECT gc.obj_id, o.objname AS ObjName, o.obj_class_id, gc.parent_id, gc.obj_id AS child_id, gc.type, gc.status,
       gc.position, gc.level, gc.parentPosition, o.caption, o.created, o.modified
FROM gc INNER JOIN OBJ o ON o.obj_id = gc.obj_id, gc_args
WHERE (gc.level > 0 OR gc_args.self = 1) AND CASE WHEN gc.level > 100 THEN abs(-9223372036854775807 - 1) ELSE 1 END
ORDER BY gc.level, gc.parentPosition, gc.position
