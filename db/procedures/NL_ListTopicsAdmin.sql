-- NL_ListTopicsAdmin(@categories_id, @language_id): the topics of a category in a language as 001's TopicAdmin lists
-- them (with the topic they stand under, its id and name, and their SMS sender, recipient and code).
SELECT t.topics_id AS ID, t.topics AS name, ct.status, ct.fk_parent_topics_id AS parent_topics_id,
    ct.categories_topics_id AS CatTopicID, p.topics AS parent, c.categories AS category, t.showtext, t.position,
    t.smssender, t.smsrecipient, t.smscode
FROM NL_CATEGORIES_TOPICS ct
    INNER JOIN NL_TOPICS t ON t.topics_id = ct.fk_topics_id AND t.fk_language_id = @language_id
    LEFT JOIN NL_TOPICS p ON p.topics_id = ct.fk_parent_topics_id AND p.fk_language_id = @language_id
    LEFT JOIN NL_CATEGORIES c ON c.categories_id = ct.fk_categories_id AND c.fk_language_id = @language_id
WHERE ct.fk_categories_id = @categories_id
ORDER BY t.position, t.topics_id;
