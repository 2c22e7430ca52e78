-- NL_ListContactCategoryTopicUnsubscribe(@LanguageID, @ContactID, @DeliveryID) (036 CategoriesTopicsInOutInfos
-- .Load_Unsubscribe; 019 NLDischarge after an unsubscription from a newsletter delivery): the topics the contact left.
SELECT cct.fk_categories_topics_id, cct.fk_contact_id, @DeliveryID AS fk_delivery_id, t.topics AS Topic,
    COALESCE(cct.modified, cct.enrolment_date) AS created
FROM NL_CONTACT_CATEGORIES_TOPICS cct
    INNER JOIN NL_CATEGORIES_TOPICS ct ON ct.categories_topics_id = cct.fk_categories_topics_id
    INNER JOIN NL_TOPICS t ON t.topics_id = ct.fk_topics_id AND t.fk_language_id = @LanguageID
WHERE cct.fk_contact_id = @ContactID AND cct.checked = 0 ORDER BY ct.position;
