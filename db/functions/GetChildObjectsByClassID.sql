-- GetChildObjectsByClassID(@include_self, @obj_id, @class_id): 005 Obj.GetChildObjects(classId): GetChildObjects'
-- rows of the class @class_id.
WITH cc_args AS (SELECT @class_id AS class_id)
SELECT c.* FROM GetChildObjects(@include_self, @obj_id) c, cc_args a WHERE c.obj_class_id = a.class_id
