-- NL_SaveObjCategory(@CatTopicId, @ObjId, @Value) (036 Categories, called with 1 for each posted topic after the flag was
-- cleared): sets checked of the object's row of that category topic (the object offers the topic), adding the row.
UPDATE NL_OBJ_CATEGORIES_TOPICS SET checked = @Value WHERE fk_obj_id = @ObjId AND fk_categories_topics_id = @CatTopicId;
INSERT INTO NL_OBJ_CATEGORIES_TOPICS (fk_obj_id, fk_categories_topics_id, checked)
    SELECT @ObjId, @CatTopicId, @Value
    WHERE NOT EXISTS (SELECT 1 FROM NL_OBJ_CATEGORIES_TOPICS WHERE fk_obj_id = @ObjId AND fk_categories_topics_id = @CatTopicId);
