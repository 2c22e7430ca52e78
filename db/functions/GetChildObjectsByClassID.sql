-- GetChildObjectsByClassID(@include_self, @obj_id, @class_id): 005 Obj.GetChildObjects(classId): GetChildObjects'
-- rows of the class @class_id.
SELECT * FROM GetChildObjects(@include_self, @obj_id) WHERE obj_class_id = @class_id
