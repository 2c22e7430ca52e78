-- ListClasses(@obj_class_id): the classes an object of class @obj_class_id may hold (CLASS_RELATION), by name (005's Obj.Classes)
SELECT c.classname, r.child_class_id
FROM CLASS_RELATION r INNER JOIN OBJ_CLASS c ON c.obj_class_id = r.child_class_id
WHERE r.parent_class_id = @obj_class_id
ORDER BY c.classname;
