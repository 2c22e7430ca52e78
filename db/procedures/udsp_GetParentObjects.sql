-- udsp_GetParentObjects(@obj_id, @class_id): 005 Obj.GetParentObjects/ParentObjects, the objects the object hangs on
-- directly (relations not deleted), of the class @class_id or of any class with 0; the hierarchical parent last.
SELECT o.obj_id, o.objname AS objName, o.obj_class_id
FROM OBJ_RELATIONS r INNER JOIN OBJ o ON o.obj_id = r.parent_obj_id
WHERE r.child_obj_id = @obj_id AND r.status < 9 AND (COALESCE(@class_id, 0) = 0 OR o.obj_class_id = @class_id)
ORDER BY r.type DESC, r.obj_relations_id;
