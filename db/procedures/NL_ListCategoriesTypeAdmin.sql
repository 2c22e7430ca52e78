-- NL_ListCategoriesTypeAdmin(@language_id, @type) (036 Categories.Load: type 12 the product search, 11 the contact
-- search categories; 001's search controls list them as CatTopicID/Topic).
SELECT ct.categories_topics_id AS CatTopicID, t.topics AS Topic, ct.fk_categories_id, c.categories AS category
FROM NL_CATEGORIES_TOPICS ct
    INNER JOIN NL_CATEGORIES c ON c.categories_id = ct.fk_categories_id AND c.fk_language_id = @language_id
    INNER JOIN NL_TOPICS t ON t.topics_id = ct.fk_topics_id AND t.fk_language_id = @language_id
WHERE c.type = @type AND ct.status = 1 ORDER BY ct.position;
