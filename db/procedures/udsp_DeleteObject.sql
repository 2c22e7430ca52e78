-- udsp_DeleteObject(@obj_id): removes an object for good with its property values and their long texts
-- (ObjAdmin.objDeleter, Obj.Delete, which then deletes the object's relations).
DELETE FROM LONGTEXT WHERE obj_prop_value_id IN (SELECT obj_prop_value_id FROM OBJ_PROP_VALUE WHERE obj_id = @obj_id);
DELETE FROM OBJ_PROP_VALUE WHERE obj_id = @obj_id;
DELETE FROM OBJ WHERE obj_id = @obj_id;
