-- udsp_Hist_MakeCategoryTopicHistory_All(@obj_id, @apply_to_child, @activity_history, @fk_contact_id_history): every
-- category topic link of the object, with @apply_to_child also of its subtree.
INSERT INTO NL_OBJ_CATEGORIES_TOPICS_HIST (fk_obj_id, fk_categories_topics_id, checked, visible, mandatory,
                                           activity_history, fk_contact_id_history, date_history)
    SELECT fk_obj_id, fk_categories_topics_id, checked, visible, mandatory, @activity_history, @fk_contact_id_history, GETDATE()
    FROM NL_OBJ_CATEGORIES_TOPICS
    WHERE fk_obj_id = @obj_id OR (@apply_to_child = 1 AND fk_obj_id IN (SELECT obj_id FROM GetChildObjects(0, @obj_id)));
