-- NL_SaveContactCategoryTopicProfileSubscribe(@CatTopicId, @ContactId, @Checked, @DeliveryId, @FormId, @FormTypeId)
-- (019 PublicCategories, the profile's topics with the form it belongs to, called positionally): subscribes (1) or
-- unsubscribes (0) the contact to the category topic through that form.
UPDATE NL_CONTACT_CATEGORIES_TOPICS SET checked = @Checked, fk_form_id = @FormId, modified = CURRENT_TIMESTAMP
WHERE fk_contact_id = @ContactId AND fk_categories_topics_id = @CatTopicId;
INSERT INTO NL_CONTACT_CATEGORIES_TOPICS (fk_contact_id, fk_categories_topics_id, checked, fk_form_id)
    SELECT @ContactId, @CatTopicId, @Checked, @FormId
    WHERE NOT EXISTS (SELECT 1 FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @ContactId AND fk_categories_topics_id = @CatTopicId);
