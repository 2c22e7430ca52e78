-- NL_SaveContactRegCategoryTopic(@CatTopicId, @ContactId, @Checked) (019 PublicCategories in double opt-in mode,
-- called positionally): a registration's topic, unconfirmed (@Checked 0) until the contact confirms; a topic the
-- contact already has confirmed stays subscribed.
UPDATE NL_CONTACT_CATEGORIES_TOPICS SET checked = @Checked, modified = CURRENT_TIMESTAMP
WHERE fk_contact_id = @ContactId AND fk_categories_topics_id = @CatTopicId AND (checked = 0 OR @Checked = 1);
INSERT INTO NL_CONTACT_CATEGORIES_TOPICS (fk_contact_id, fk_categories_topics_id, checked)
    SELECT @ContactId, @CatTopicId, @Checked
    WHERE NOT EXISTS (SELECT 1 FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @ContactId AND fk_categories_topics_id = @CatTopicId);
