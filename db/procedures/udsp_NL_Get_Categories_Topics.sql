-- udsp_NL_Get_Categories_Topics(@nl_selection_definition_id, @fk_language_id, @defaultLanguage) (001
-- SelectionBasisControl): each category (categories_topic_id 0) followed by its topics, checked where the definition
-- offers them.
SELECT c.categories_id, 0 AS categories_topic_id, COALESCE(c.categories, cd.categories) AS title,
    CASE WHEN EXISTS (SELECT 1 FROM NL_SELECTION_DEFINITION_DETAIL d WHERE d.fk_nl_selection_definition_id = @nl_selection_definition_id
        AND d.selectionfield_type = 2 AND d.fk_categories_id = c.categories_id AND COALESCE(d.fk_categories_topics_id, 0) = 0 AND d.status = 1 AND d.hide = 0) THEN 1 ELSE 0 END AS checked,
    c.position AS catpos, 0 AS toppos
FROM (SELECT DISTINCT categories_id FROM NL_CATEGORIES WHERE status = 1) k
    LEFT JOIN NL_CATEGORIES c ON c.categories_id = k.categories_id AND c.fk_language_id = @fk_language_id
    LEFT JOIN NL_CATEGORIES cd ON cd.categories_id = k.categories_id AND cd.fk_language_id = @defaultLanguage
UNION ALL
SELECT ct.fk_categories_id, ct.categories_topics_id,
    COALESCE((SELECT topics FROM NL_TOPICS WHERE topics_id = ct.fk_topics_id AND fk_language_id = @fk_language_id),
        (SELECT topics FROM NL_TOPICS WHERE topics_id = ct.fk_topics_id AND fk_language_id = @defaultLanguage), ''),
    CASE WHEN EXISTS (SELECT 1 FROM NL_SELECTION_DEFINITION_DETAIL d WHERE d.fk_nl_selection_definition_id = @nl_selection_definition_id
        AND d.selectionfield_type = 2 AND d.fk_categories_topics_id = ct.categories_topics_id AND d.status = 1 AND d.hide = 0) THEN 1 ELSE 0 END,
    (SELECT MIN(position) FROM NL_CATEGORIES WHERE categories_id = ct.fk_categories_id), ct.position
FROM NL_CATEGORIES_TOPICS ct WHERE ct.status = 1
ORDER BY 5, 1, 6, 2;
