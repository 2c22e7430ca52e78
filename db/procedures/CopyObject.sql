-- CopyObject(@source_obj_id, @Id OUTPUT): 005 ObjAdmin.CopyObject (Copy, AddEntry): a new object of the source's
-- class, name and caption with a copy of its property values (and their long texts), languages and users; no relations. @Id is its id.
INSERT INTO OBJ (objname, obj_class_id, caption, last_user, Status_Obj)
    SELECT objname, obj_class_id, caption, last_user, Status_Obj FROM OBJ WHERE obj_id = @source_obj_id;
DECLARE @newId INT;
SET @newId = CASE WHEN changes() > 0 THEN last_insert_rowid() END;
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value], last_user)
    SELECT @newId, obj_prop_field_id, language_id, [value], last_user FROM OBJ_PROP_VALUE WHERE obj_id = @source_obj_id
    ORDER BY obj_prop_value_id;
INSERT INTO LONGTEXT (obj_prop_value_id, [value])
    SELECT n.obj_prop_value_id, lt.[value] FROM OBJ_PROP_VALUE o
    INNER JOIN LONGTEXT lt ON lt.obj_prop_value_id = o.obj_prop_value_id
    INNER JOIN OBJ_PROP_VALUE n ON n.obj_id = @newId AND n.obj_prop_field_id = o.obj_prop_field_id AND n.language_id = o.language_id
    WHERE o.obj_id = @source_obj_id;
INSERT INTO OBJ_LANGUAGE (obj_id, language_id) SELECT @newId, language_id FROM OBJ_LANGUAGE WHERE obj_id = @source_obj_id;
INSERT INTO OBJ_USER (user_id, obj_id, mode) SELECT user_id, @newId, mode FROM OBJ_USER WHERE obj_id = @source_obj_id;
SELECT @newId AS [@Id];
