-- NL_SaveContactCategoryTopicProfile(@CatTopicId, @ContactId, @Checked, @DeliveryId) (019 PublicCategories, the topics
-- of the profile, called positionally; @DeliveryId the newsletter the profile link came from, 0 none): subscribes (1)
-- or unsubscribes (0) the contact to the category topic.
UPDATE NL_CONTACT_CATEGORIES_TOPICS SET checked = @Checked, modified = CURRENT_TIMESTAMP
WHERE fk_contact_id = @ContactId AND fk_categories_topics_id = @CatTopicId;
INSERT INTO NL_CONTACT_CATEGORIES_TOPICS (fk_contact_id, fk_categories_topics_id, checked)
    SELECT @ContactId, @CatTopicId, @Checked
    WHERE NOT EXISTS (SELECT 1 FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @ContactId AND fk_categories_topics_id = @CatTopicId);
