-- udsp_GetParentObjects(@obj_id, @class_id): 005 Obj.GetParentObjects/ParentObjects, the objects the object hangs on
-- directly (relations not deleted), of the class @class_id or of any class with 0; the hierarchical parent last.
-- @class_id 99 asks for every ancestor up to the root, nearest first (013 index/adminIndex open the tree along that
-- path; NewObject refuses them as new parents).
SELECT obj_id, objName, obj_class_id FROM (
    SELECT o.obj_id, o.objname AS objName, o.obj_class_id, 0 AS lvl, r.type AS rtype, r.obj_relations_id AS rid
    FROM OBJ_RELATIONS r INNER JOIN OBJ o ON o.obj_id = r.parent_obj_id
    WHERE r.child_obj_id = @obj_id AND r.status < 9 AND COALESCE(@class_id, 0) <> 99
      AND (COALESCE(@class_id, 0) = 0 OR o.obj_class_id = @class_id)
    UNION ALL
    SELECT gp.obj_id, gp.ObjName, gp.obj_class_id, gp.level, 0, 0 FROM GetParentObjects(0, @obj_id) gp WHERE @class_id = 99)
ORDER BY lvl, rtype DESC, rid;
