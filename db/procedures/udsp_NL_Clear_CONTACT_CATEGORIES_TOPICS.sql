-- udsp_NL_Clear_CONTACT_CATEGORIES_TOPICS(@ContactId) (036 CategoriesTopics.ClearTopicList, before SaveTopicList
-- checks the ticked ones again): unchecks all subscriptions of the contact; the rows stay, so that 001's
-- ContactCategories can log the unticked ones as unsubscriptions (their status and validity).
UPDATE NL_CONTACT_CATEGORIES_TOPICS SET checked = 0 WHERE fk_contact_id = @ContactId;
