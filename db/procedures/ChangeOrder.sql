-- ChangeOrder(@rel_id, @newpos): 005 Relation.Position: moves the relation to @newpos among the relations of its
-- parent; the siblings between the old and the new place move up or down by one.
DECLARE @parent INT;
DECLARE @old INT;
SELECT @parent = parent_obj_id, @old = position FROM OBJ_RELATIONS WHERE obj_relations_id = @rel_id;
UPDATE OBJ_RELATIONS SET position = position + 1
    WHERE parent_obj_id = @parent AND obj_relations_id <> @rel_id AND @newpos < @old AND position >= @newpos AND position < @old;
UPDATE OBJ_RELATIONS SET position = position - 1
    WHERE parent_obj_id = @parent AND obj_relations_id <> @rel_id AND @newpos > @old AND position > @old AND position <= @newpos;
UPDATE OBJ_RELATIONS SET position = @newpos WHERE obj_relations_id = @rel_id;
