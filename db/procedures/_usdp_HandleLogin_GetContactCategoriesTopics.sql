-- _usdp_HandleLogin_GetContactCategoriesTopics(@aUserId, @aCategoryId, @oCategoriyTopicsIds OUTPUT)
-- 047 CUSessionState.__JoinArea: the contact's subscribed category topics of the area (category) @aCategoryId,
-- as "#2#3#" ("" for none).
SELECT IFNULL((SELECT '#' || group_concat(ct.fk_categories_topics_id, '#') || '#' FROM NL_CONTACT_CATEGORIES_TOPICS ct
        INNER JOIN NL_CATEGORIES_TOPICS t ON t.categories_topics_id = ct.fk_categories_topics_id
        WHERE ct.fk_contact_id = @aUserId AND ct.checked = 1 AND t.fk_categories_id = @aCategoryId), '') AS [@oCategoriyTopicsIds];
