-- NL_SaveLockVisibleObjCategory(@CatTopicId, @ObjId, @Value) (036 Categories, called with 1 for each posted topic after the flag was
-- cleared): sets LockVisibleForEditor of the object's row of that category topic (the object locks the topic's visibility for the editor), adding the row.
UPDATE NL_OBJ_CATEGORIES_TOPICS SET LockVisibleForEditor = @Value WHERE fk_obj_id = @ObjId AND fk_categories_topics_id = @CatTopicId;
INSERT INTO NL_OBJ_CATEGORIES_TOPICS (fk_obj_id, fk_categories_topics_id, checked, LockVisibleForEditor)
    SELECT @ObjId, @CatTopicId, 0, @Value
    WHERE NOT EXISTS (SELECT 1 FROM NL_OBJ_CATEGORIES_TOPICS WHERE fk_obj_id = @ObjId AND fk_categories_topics_id = @CatTopicId);
