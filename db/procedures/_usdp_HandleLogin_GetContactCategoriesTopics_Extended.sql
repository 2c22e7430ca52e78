-- _usdp_HandleLogin_GetContactCategoriesTopics_Extended(@aUserId, @aCategoryId, @oCategoriyTopicsIds)
-- 047 CUSessionState (CU setting UseExtendedSessionState): the contact's subscribed category topics with their
-- active rights, "#topic||right#..." as retrieveExtendedCategoriesTopicsRights builds it, in column Categories;
-- only the category @aCategoryId where one is given.
SELECT IFNULL((SELECT '#' || group_concat(x.pair, '#') || '#' FROM (
        SELECT r.fk_categories_topics_id || '||' || r.fk_rights_id AS pair
        FROM NL_CONTACT_CATEGORIES_TOPICS_RIGHTS r
            INNER JOIN NL_RIGHTS nr ON nr.rights_id = r.fk_rights_id
            INNER JOIN NL_CONTACT_CATEGORIES_TOPICS ct ON ct.fk_categories_topics_id = r.fk_categories_topics_id AND ct.fk_contact_id = r.fk_contact_id
            INNER JOIN NL_CATEGORIES_TOPICS t ON t.categories_topics_id = r.fk_categories_topics_id
        WHERE r.fk_contact_id = @aUserId AND nr.status = 1 AND ct.checked = 1
            AND (IFNULL(@aCategoryId, 0) <= 0 OR t.fk_categories_id = @aCategoryId)
        ORDER BY r.fk_categories_topics_id, r.fk_rights_id) x), '') AS Categories;
