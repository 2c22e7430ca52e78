-- udsp_STAT_Get_Selection_From_Definition(@aDefStatID, @aLangID, @aStaID): 017 StatSelection's category list: the category topic criteria of a statistic (one row per topic, SelectedCategoryTopic set when ticked).
SELECT s.STAT_Data_Statistic_Selection_id, s.SelectionName, s.fk_categories_topics_id AS categories_id,
       COALESCE(t.topics, '') AS categories, CASE WHEN s.SelectionValue = '1' THEN s.fk_categories_topics_id END AS SelectedCategoryTopic
FROM STAT_Data_Statistic_Selection s
LEFT JOIN NL_CATEGORIES_TOPICS ct ON ct.categories_topics_id = s.fk_categories_topics_id
LEFT JOIN NL_TOPICS t ON t.topics_id = ct.fk_topics_id AND t.fk_language_id = @aLangID
WHERE s.fk_STAT_Statistic_id = @aStaID AND s.fk_CUB_sys_ConditionField_id = 91
ORDER BY s.STAT_Data_Statistic_Selection_id;
