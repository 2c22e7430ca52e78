-- udsp_SURVEY_ReportSurveyBySurveyOnline(@surveyOnlineId, @languageId): the pages (Level 1), questions (2) and answers (3) of a published version, the header of its answers-by-contacts matrix. (031/022 survey editor)
SELECT 1 AS Level, st.SURVEY_Base_StructureOnline_id AS StructureOnlineId, 0 AS QuestionOnlineParentId, 0 AS QuestionOnlineId, 0 AS AnswerOnlineId, t.Name, 0 AS AnswerTypeId, 0 AS IsContactInfo,
       st.Position AS p1, 0 AS p2, 0 AS p3
FROM SURVEY_Base_StructureOnline st LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'SO' AND t.fk_id = st.SURVEY_Base_StructureOnline_id AND t.fk_Language_id = @languageId
WHERE st.fk_SURVEY_Base_SurveyOnline_id = @surveyOnlineId
UNION ALL
SELECT 2, q.fk_SURVEY_Base_StructureOnline_id, COALESCE(q.fk_SURVEY_Base_QuestionOnline_id_Parent, 0), q.SURVEY_Base_QuestionOnline_id, 0, t.Name, 0, q.IsContactInfo, st.Position, q.Position, 0
FROM SURVEY_Base_QuestionOnline q JOIN SURVEY_Base_StructureOnline st ON st.SURVEY_Base_StructureOnline_id = q.fk_SURVEY_Base_StructureOnline_id
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'QO' AND t.fk_id = q.SURVEY_Base_QuestionOnline_id AND t.fk_Language_id = @languageId
WHERE q.fk_SURVEY_Base_SurveyOnline_id = @surveyOnlineId
UNION ALL
SELECT 3, q.fk_SURVEY_Base_StructureOnline_id, COALESCE(q.fk_SURVEY_Base_QuestionOnline_id_Parent, 0), q.SURVEY_Base_QuestionOnline_id, a.SURVEY_Base_AnswerOnline_id, t.Name, a.fk_SURVEY_Code_AnswerType_id, q.IsContactInfo,
       st.Position, q.Position, qa.Position
FROM SURVEY_Base_QuestionOnline q JOIN SURVEY_Base_StructureOnline st ON st.SURVEY_Base_StructureOnline_id = q.fk_SURVEY_Base_StructureOnline_id
JOIN SURVEY_Base_QuestionAnswerOnline qa ON qa.fk_SURVEY_Base_QuestionOnline_id = q.SURVEY_Base_QuestionOnline_id
JOIN SURVEY_Base_AnswerOnline a ON a.SURVEY_Base_AnswerOnline_id = qa.fk_SURVEY_Base_AnswerOnline_id
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'AO' AND t.fk_id = a.SURVEY_Base_AnswerOnline_id AND t.fk_Language_id = @languageId
WHERE q.fk_SURVEY_Base_SurveyOnline_id = @surveyOnlineId
ORDER BY p1, p2, p3, Level;
