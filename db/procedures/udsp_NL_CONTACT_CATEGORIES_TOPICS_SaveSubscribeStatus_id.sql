-- udsp_NL_CONTACT_CATEGORIES_TOPICS_SaveSubscribeStatus_id(@fk_contact_id, @fk_categories_topics_id, @fk_subscribeStatus_id)
-- 001 ContactCategories (category option Status): the subscription status of the contact's topic.
UPDATE NL_CONTACT_CATEGORIES_TOPICS SET fk_subscribeStatus_id = @fk_subscribeStatus_id
WHERE fk_contact_id = @fk_contact_id AND fk_categories_topics_id = @fk_categories_topics_id;
