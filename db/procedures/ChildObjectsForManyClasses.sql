-- ChildObjectsForManyClasses(@obj_id, @class_ids): 005 ObjAdmin.getChildObjectReader (Containers: classes "4,43,54"):
-- the children of @obj_id in the hierarchy (relation type 1, not deleted) whose class is in the comma list, in
-- their order, with the object's status (Status, read for the entries of an object set).
SELECT o.obj_id, o.objname, o.obj_class_id, o.caption, o.created, o.modified, o.last_user, o.Status_Obj AS Status FROM OBJ o
    INNER JOIN OBJ_RELATIONS r ON r.child_obj_id = o.obj_id
WHERE r.parent_obj_id = @obj_id AND (',' || REPLACE(@class_ids, ' ', '') || ',') LIKE ('%,' || o.obj_class_id || ',%')
    AND r.type = 1 AND r.status < 9
ORDER BY r.position;
