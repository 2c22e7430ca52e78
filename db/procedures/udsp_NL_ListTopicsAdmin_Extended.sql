-- udsp_NL_ListTopicsAdmin_Extended(@categories_id, @fk_language_id): the topics of a category in a language as 001's
-- TopicAdminMultiLang lists them: with whether each is offered in individual languages and in which (their names in
-- that language), the topic it stands under, its SMS sender, recipient and code.
SELECT t.topics_id AS ID, t.topics AS name, IFNULL(t.individualLanguage, 0) AS individualLanguage,
    (SELECT group_concat(s.name, ', ') FROM udvw_CategoryLanguages_Status s
     WHERE s.topics_id = t.topics_id AND s.fk_language_id = @fk_language_id AND s.status = 1) AS languages,
    ct.status, ct.fk_parent_topics_id AS parent_topics_id, ct.categories_topics_id AS CatTopicID, p.topics AS parent,
    t.smssender, t.smsrecipient, t.smscode, c.categories AS category, t.showtext, t.position
FROM NL_CATEGORIES_TOPICS ct
    INNER JOIN NL_TOPICS t ON t.topics_id = ct.fk_topics_id AND t.fk_language_id = @fk_language_id
    LEFT JOIN NL_TOPICS p ON p.topics_id = ct.fk_parent_topics_id AND p.fk_language_id = @fk_language_id
    LEFT JOIN NL_CATEGORIES c ON c.categories_id = ct.fk_categories_id AND c.fk_language_id = @fk_language_id
WHERE ct.fk_categories_id = @categories_id
ORDER BY t.position, t.topics_id;
