-- udsp_LoadParentPages(@obj_id): 005 Obj.ParentPages: the pages (class 3) the object stands on, that is the
-- first page above it on each way up (relations not deleted; a container used on several pages has them all).
WITH RECURSIVE up(obj_id, is_page, depth) AS (
    SELECT o.obj_id, o.obj_class_id = 3, 1 FROM OBJ_RELATIONS r INNER JOIN OBJ o ON o.obj_id = r.parent_obj_id
    WHERE r.child_obj_id = @obj_id AND r.status < 9
    UNION
    SELECT o.obj_id, o.obj_class_id = 3, up.depth + 1 FROM up INNER JOIN OBJ_RELATIONS r ON r.child_obj_id = up.obj_id
    INNER JOIN OBJ o ON o.obj_id = r.parent_obj_id
    WHERE up.is_page = 0 AND r.status < 9 AND up.depth < 50)
SELECT o.obj_id, o.objname FROM OBJ o INNER JOIN (SELECT obj_id, MIN(depth) AS depth FROM up WHERE is_page = 1 GROUP BY obj_id) p
    ON p.obj_id = o.obj_id
ORDER BY p.depth, o.obj_id;
