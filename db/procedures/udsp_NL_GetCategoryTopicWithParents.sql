-- udsp_NL_GetCategoryTopicWithParents(@CategoryId, @Separator) (036 CategoriesTopics.GetCategoryTopicWithParents; 020
-- ObjCategories): each category topic of the category that sits under another (fk_parent_topics_id), with the ids of
-- all its parents from the top down joined by @Separator; the full chain comes first.
WITH RECURSIVE chain(child, parent, ids) AS (
    SELECT categories_topics_id, fk_parent_topics_id, CAST(fk_parent_topics_id AS TEXT) FROM NL_CATEGORIES_TOPICS
    WHERE fk_categories_id = @CategoryId AND fk_parent_topics_id > 0
    UNION ALL
    SELECT chain.child, p.fk_parent_topics_id, CAST(p.fk_parent_topics_id AS TEXT) || @Separator || chain.ids
    FROM chain INNER JOIN NL_CATEGORIES_TOPICS p ON p.categories_topics_id = chain.parent WHERE p.fk_parent_topics_id > 0
)
SELECT child AS fk_Categories_Topics_id_Child, ids AS ParentIds FROM chain ORDER BY child, LENGTH(ids) DESC;
