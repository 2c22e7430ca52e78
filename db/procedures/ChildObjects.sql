-- ChildObjects(@obj_id, @class_id): 005 ObjAdmin.getChildObjectReader (Fields, Images, ... of an object): the children
-- of @obj_id in the hierarchy (relation type 1, not deleted), of class @class_id (0: all), in their order.
SELECT o.obj_id, o.objname, o.obj_class_id, o.caption, o.created, o.modified, o.last_user FROM OBJ o
    INNER JOIN OBJ_RELATIONS r ON r.child_obj_id = o.obj_id
WHERE r.parent_obj_id = @obj_id AND (o.obj_class_id = @class_id OR @class_id = 0) AND r.type = 1 AND r.status < 9
ORDER BY r.position;
