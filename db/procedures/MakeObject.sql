-- MakeObject(@parent_obj_id, @class_id, @objname, @position, @Id OUTPUT): 005 ObjAdmin.MakeObject (CreateCUObject):
-- a new object of the class named @objname, hung under @parent_obj_id by a hierarchical relation (status 1,
-- changed) at @position, or after the last child when @position is 0; @Id is the new object's id.
INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@objname, @class_id, @objname);
DECLARE @newId INT;
SET @newId = last_insert_rowid();
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, mode, status, position)
    SELECT @parent_obj_id, @newId, 1, 0, 1,
        CASE WHEN COALESCE(@position, 0) > 0 THEN @position
             ELSE (SELECT COALESCE(MAX(position), 0) + 1 FROM OBJ_RELATIONS WHERE parent_obj_id = @parent_obj_id) END;
SELECT @newId AS [@Id];
