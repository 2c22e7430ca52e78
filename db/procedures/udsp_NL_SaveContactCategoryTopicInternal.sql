-- udsp_NL_SaveContactCategoryTopicInternal(@contactId, @categoryTopicIds, @FormId) (019 NLRegistration, the advisor's
-- internal registration nlregInternal.aspx): of the form's topics, the listed ones (comma-separated) are subscribed,
-- the others unsubscribed.
UPDATE NL_CONTACT_CATEGORIES_TOPICS SET checked = CASE WHEN instr(',' || @categoryTopicIds || ',', ',' || fk_categories_topics_id || ',') > 0 THEN 1 ELSE 0 END,
    fk_form_id = @FormId, modified = CURRENT_TIMESTAMP
WHERE fk_contact_id = @contactId AND fk_categories_topics_id IN (SELECT fk_categories_topics_id FROM NL_OBJ_CATEGORIES_TOPICS WHERE fk_obj_id = @FormId);
INSERT INTO NL_CONTACT_CATEGORIES_TOPICS (fk_contact_id, fk_categories_topics_id, checked, fk_form_id)
    SELECT @contactId, o.fk_categories_topics_id, 1, @FormId FROM NL_OBJ_CATEGORIES_TOPICS o
    WHERE o.fk_obj_id = @FormId AND instr(',' || @categoryTopicIds || ',', ',' || o.fk_categories_topics_id || ',') > 0
        AND NOT EXISTS (SELECT 1 FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @contactId AND fk_categories_topics_id = o.fk_categories_topics_id);
