-- udsp_STAT_GetSelections(@stat_id, @lang_id): 017 a statistic's selection criteria with their condition field and, for category topic rows, the topic's name in that language.
SELECT s.STAT_Data_Statistic_Selection_id, s.fk_STAT_Statistic_id, s.SelectionName, s.FunctionName, s.SQLParameter,
       s.fk_CUB_sys_ConditionField_id, s.fk_CUB_sys_ConditionField_id AS ConditionField_Id, f.ConditionField, f.TypeName,
       s.SelectionValue, s.SelectionValue_Date, s.fk_categories_topics_id, COALESCE(t.topics, '') AS TopicName
FROM STAT_Data_Statistic_Selection s
LEFT JOIN STAT_Code_ConditionField f ON f.STAT_Code_ConditionField_id = s.fk_CUB_sys_ConditionField_id
LEFT JOIN NL_CATEGORIES_TOPICS ct ON ct.categories_topics_id = s.fk_categories_topics_id
LEFT JOIN NL_TOPICS t ON t.topics_id = ct.fk_topics_id AND t.fk_language_id = @lang_id
WHERE s.fk_STAT_Statistic_id = @stat_id AND s.Hide = 0
ORDER BY s.STAT_Data_Statistic_Selection_id;
