-- NL_SaveContactCategoryTopic(@CatTopicId, @ContactId, @Checked) (036 Categories.Save, CategoriesTopics.SaveTopicList,
-- SearchTopic): subscribes (1) or unsubscribes (0) the contact to one category topic.
UPDATE NL_CONTACT_CATEGORIES_TOPICS SET checked = @Checked, modified = CURRENT_TIMESTAMP
WHERE fk_contact_id = @ContactId AND fk_categories_topics_id = @CatTopicId;
INSERT INTO NL_CONTACT_CATEGORIES_TOPICS (fk_contact_id, fk_categories_topics_id, checked)
    SELECT @ContactId, @CatTopicId, @Checked
    WHERE NOT EXISTS (SELECT 1 FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @ContactId AND fk_categories_topics_id = @CatTopicId);
