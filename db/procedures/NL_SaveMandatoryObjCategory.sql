-- NL_SaveMandatoryObjCategory(@CatTopicId, @ObjId, @Value) (036 Categories, called with 1 for each posted topic after the flag was
-- cleared): sets mandatory of the object's row of that category topic (the object keeps the topic mandatory on its form), adding the row.
UPDATE NL_OBJ_CATEGORIES_TOPICS SET mandatory = @Value WHERE fk_obj_id = @ObjId AND fk_categories_topics_id = @CatTopicId;
INSERT INTO NL_OBJ_CATEGORIES_TOPICS (fk_obj_id, fk_categories_topics_id, checked, mandatory)
    SELECT @ObjId, @CatTopicId, 0, @Value
    WHERE NOT EXISTS (SELECT 1 FROM NL_OBJ_CATEGORIES_TOPICS WHERE fk_obj_id = @ObjId AND fk_categories_topics_id = @CatTopicId);
