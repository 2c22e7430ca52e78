-- NL_SaveContactCategoryTopic(@fk_categories_topics_id, @fk_contact_id, @checked) (036 Categories.Save,
-- CategoriesTopics.SaveTopicList, SearchTopic positionally; 001 AddressControl by name): subscribes (1) or
-- unsubscribes (0) the contact to one category topic.
UPDATE NL_CONTACT_CATEGORIES_TOPICS SET checked = @checked, modified = CURRENT_TIMESTAMP
WHERE fk_contact_id = @fk_contact_id AND fk_categories_topics_id = @fk_categories_topics_id;
INSERT INTO NL_CONTACT_CATEGORIES_TOPICS (fk_contact_id, fk_categories_topics_id, checked)
    SELECT @fk_contact_id, @fk_categories_topics_id, @checked
    WHERE NOT EXISTS (SELECT 1 FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @fk_contact_id AND fk_categories_topics_id = @fk_categories_topics_id);
