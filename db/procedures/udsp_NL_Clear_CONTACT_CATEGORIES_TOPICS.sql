-- udsp_NL_Clear_CONTACT_CATEGORIES_TOPICS(@ContactId) (036 CategoriesTopics.ClearTopicList, before SaveTopicList
-- writes the checked ones again): drops all subscriptions of the contact.
DELETE FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @ContactId;
