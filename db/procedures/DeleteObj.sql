-- DeleteObj(@ObjID): task DeleteObject: removes an object for good, its property values and their long texts, after
-- the task has deleted its children and relations.
DELETE FROM LONGTEXT WHERE obj_prop_value_id IN (SELECT obj_prop_value_id FROM OBJ_PROP_VALUE WHERE obj_id = @ObjID);
DELETE FROM OBJ_PROP_VALUE WHERE obj_id = @ObjID;
DELETE FROM OBJ WHERE obj_id = @ObjID;
