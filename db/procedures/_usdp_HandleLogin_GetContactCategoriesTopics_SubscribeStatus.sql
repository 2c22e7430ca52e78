-- _usdp_HandleLogin_GetContactCategoriesTopics_SubscribeStatus(@iUserId, @iCategoryTopicId)
-- 047 CUSessionState (CU setting UseExtendedSessionState): whether the contact is subscribed (1) or not (0) to the
-- login's area @iCategoryTopicId (a category, as CUSessionState passes it); no subscription expiry is kept, so
-- DaysToExpiration is empty.
SELECT IFNULL((SELECT MAX(ct.checked) FROM NL_CONTACT_CATEGORIES_TOPICS ct
        INNER JOIN NL_CATEGORIES_TOPICS t ON t.categories_topics_id = ct.fk_categories_topics_id
        WHERE ct.fk_contact_id = @iUserId AND (IFNULL(@iCategoryTopicId, 0) <= 0 OR t.fk_categories_id = @iCategoryTopicId)), 0) AS SubscribeStatusId,
    NULL AS DaysToExpiration;
