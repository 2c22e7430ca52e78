-- udsp_NL_SaveCategoryTopicSubscribeByCategoryTopicIdContactIdFormIdSubscription(@aCategoryTopicId, @aContactId, @aFormId,
-- @aSubscription) (036 Contact.HandleCategoriesTopicsSubscritionByCategoryTopicId): @aSubscription 1 subscribes, 0
-- unsubscribes the contact to the category topic through the form.
UPDATE NL_CONTACT_CATEGORIES_TOPICS SET checked = @aSubscription, fk_form_id = @aFormId, modified = CURRENT_TIMESTAMP
WHERE fk_contact_id = CAST(@aContactId AS INT) AND fk_categories_topics_id = @aCategoryTopicId;
INSERT INTO NL_CONTACT_CATEGORIES_TOPICS (fk_contact_id, fk_categories_topics_id, checked, fk_form_id)
    SELECT CAST(@aContactId AS INT), @aCategoryTopicId, @aSubscription, @aFormId
    WHERE NOT EXISTS (SELECT 1 FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = CAST(@aContactId AS INT) AND fk_categories_topics_id = @aCategoryTopicId);
