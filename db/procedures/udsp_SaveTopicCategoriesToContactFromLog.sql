-- udsp_SaveTopicCategoriesToContactFromLog(@contactLogId, @contactId) (036 ContactLogDataAccess.SaveToRealContact, on
-- approving a change request): subscribes the contact to the topics the request asked for.
UPDATE NL_CONTACT_CATEGORIES_TOPICS SET checked = 1, modified = CURRENT_TIMESTAMP
WHERE fk_contact_id = @contactId AND fk_categories_topics_id IN
    (SELECT categoryTopicId FROM _CUB_log_NL_Contact_Categories WHERE _CUB_log_NL_Contact_id = @contactLogId);
INSERT INTO NL_CONTACT_CATEGORIES_TOPICS (fk_contact_id, fk_categories_topics_id, checked)
SELECT DISTINCT @contactId, categoryTopicId, 1 FROM _CUB_log_NL_Contact_Categories
WHERE _CUB_log_NL_Contact_id = @contactLogId AND categoryTopicId IS NOT NULL AND categoryTopicId NOT IN
    (SELECT fk_categories_topics_id FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @contactId);
