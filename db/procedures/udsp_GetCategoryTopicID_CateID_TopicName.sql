-- udsp_GetCategoryTopicID_CateID_TopicName(@categoryID, @topicName) (036 CategoriesTopics.LoadCategoryTopicID, the
-- import): the category topic of that category whose topic has that name in any language.
SELECT ct.categories_topics_id FROM NL_CATEGORIES_TOPICS ct INNER JOIN NL_TOPICS t ON t.topics_id = ct.fk_topics_id
WHERE ct.fk_categories_id = @categoryID AND t.topics = @topicName LIMIT 1;
