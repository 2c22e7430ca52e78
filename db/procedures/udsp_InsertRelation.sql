-- udsp_InsertRelation(@parentId, @childId, @relationMode, @relationType, @position, @status, @preservePosition): 005
-- ObjAdmin.InsertRelation: hangs @childId on @parentId (unless that relation of the type is there already); with
-- @preservePosition at @position as given, else after the parent's last child; status None (0) stores Changed (1).
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, mode, status, position)
SELECT @parentId, @childId, @relationType, COALESCE(@relationMode, 0),
       CASE WHEN COALESCE(@status, 0) > 0 THEN @status ELSE 1 END,
       CASE WHEN COALESCE(@preservePosition, 0) = 1 THEN COALESCE(@position, 0)
            ELSE (SELECT COALESCE(MAX(position), 0) + 1 FROM OBJ_RELATIONS WHERE parent_obj_id = @parentId) END
WHERE NOT EXISTS (SELECT 1 FROM OBJ_RELATIONS WHERE parent_obj_id = @parentId AND child_obj_id = @childId AND type = @relationType);
