-- udsp_SURVEY_ReportSurveyBySurveyOnline(@surveyOnlineId, @languageId): the pages (Level 1), questions (2) and answers (3) of a published version, the header of its answers-by-contacts matrix. (031/022 survey editor)
DECLARE @surveyId INT;
SET @surveyId = (SELECT fk_SURVEY_Base_Survey_id FROM SURVEY_Base_SurveyOnline WHERE SURVEY_Base_SurveyOnline_id = @surveyOnlineId);
SELECT 1 AS Level, st.SURVEY_Base_Structure_id AS StructureOnlineId, 0 AS QuestionOnlineParentId, 0 AS QuestionOnlineId, 0 AS AnswerOnlineId, t.Name, 0 AS AnswerTypeId, 0 AS IsContactInfo,
       st.Position AS p1, 0 AS p2, 0 AS p3
FROM SURVEY_Base_Structure st LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'S' AND t.fk_id = st.SURVEY_Base_Structure_id AND t.fk_Language_id = @languageId
WHERE st.fk_SURVEY_Base_Survey_id = @surveyId
UNION ALL
SELECT 2, q.fk_SURVEY_Base_Structure_id, COALESCE(q.fk_SURVEY_Base_Question_id_Parent, 0), q.SURVEY_Base_Question_id, 0, t.Name, 0, q.IsContactInfo, st.Position, q.Position, 0
FROM SURVEY_Base_Question q JOIN SURVEY_Base_Structure st ON st.SURVEY_Base_Structure_id = q.fk_SURVEY_Base_Structure_id
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'Q' AND t.fk_id = q.SURVEY_Base_Question_id AND t.fk_Language_id = @languageId
WHERE st.fk_SURVEY_Base_Survey_id = @surveyId
UNION ALL
SELECT 3, q.fk_SURVEY_Base_Structure_id, COALESCE(q.fk_SURVEY_Base_Question_id_Parent, 0), q.SURVEY_Base_Question_id, a.SURVEY_Base_Answer_id, t.Name, a.fk_SURVEY_Code_AnswerType_id, q.IsContactInfo,
       st.Position, q.Position, qa.Position
FROM SURVEY_Base_Question q JOIN SURVEY_Base_Structure st ON st.SURVEY_Base_Structure_id = q.fk_SURVEY_Base_Structure_id
JOIN SURVEY_Base_QuestionAnswer qa ON qa.fk_SURVEY_Base_Question_id = q.SURVEY_Base_Question_id
JOIN SURVEY_Base_Answer a ON a.SURVEY_Base_Answer_id = qa.fk_SURVEY_Base_Answer_id
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'A' AND t.fk_id = a.SURVEY_Base_Answer_id AND t.fk_Language_id = @languageId
WHERE st.fk_SURVEY_Base_Survey_id = @surveyId
ORDER BY p1, p2, p3, Level;
