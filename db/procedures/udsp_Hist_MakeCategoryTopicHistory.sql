-- udsp_Hist_MakeCategoryTopicHistory(@obj_id, @categories_topics_id, @activity_history, @fk_contact_id_history): an
-- object's link to a newsletter category topic as it is now.
INSERT INTO NL_OBJ_CATEGORIES_TOPICS_HIST (fk_obj_id, fk_categories_topics_id, checked, visible, mandatory,
                                           activity_history, fk_contact_id_history, date_history)
    SELECT fk_obj_id, fk_categories_topics_id, checked, visible, mandatory, @activity_history, @fk_contact_id_history, GETDATE()
    FROM NL_OBJ_CATEGORIES_TOPICS WHERE fk_obj_id = @obj_id AND fk_categories_topics_id = @categories_topics_id;
