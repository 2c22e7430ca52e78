-- NL_ListContactCategoryTopicSubscribe(@LanguageID, @ContactID) (036 CategoriesTopicsInOutInfos.Load_Subscribe; 019
-- NLCategories and NLDischarge list them): the topics the contact is subscribed to, with the date of the subscription.
SELECT cct.fk_categories_topics_id, cct.fk_contact_id, t.topics AS Topic, cct.enrolment_date AS created
FROM NL_CONTACT_CATEGORIES_TOPICS cct
    INNER JOIN NL_CATEGORIES_TOPICS ct ON ct.categories_topics_id = cct.fk_categories_topics_id
    INNER JOIN NL_TOPICS t ON t.topics_id = ct.fk_topics_id AND t.fk_language_id = @LanguageID
WHERE cct.fk_contact_id = @ContactID AND cct.checked = 1 ORDER BY ct.position;
