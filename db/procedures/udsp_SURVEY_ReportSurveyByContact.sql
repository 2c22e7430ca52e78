-- udsp_SURVEY_ReportSurveyByContact(@summaryId, @languageId, @dateFrom, @dateTo): one filled-in survey: the pages (Level 1) and questions (2) of its published version and the answers given (3) with value and date. (031/022 survey editor)
DECLARE @onlineId INT;
SET @onlineId = (SELECT fk_SURVEY_Base_SurveyOnline_id FROM SURVEY_Data_SurveyResultSummary WHERE SURVEY_Data_SurveyResultSummary_id = @summaryId);
SELECT 1 AS Level, st.SURVEY_Base_StructureOnline_id AS StructureOnlineId, 0 AS QuestionOnlineParentId, 0 AS QuestionOnlineId, 0 AS AnswerOnlineId, t.Name, 0 AS AnswerTypeId,
       NULL AS Comment, NULL AS Header, 0 AS HasInputValue, 0 AS IsContactInfo, NULL AS AnsweredDate, NULL AS SurveyValue, st.Position AS p1, 0 AS p2, 0 AS p3
FROM SURVEY_Base_StructureOnline st LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'SO' AND t.fk_id = st.SURVEY_Base_StructureOnline_id AND t.fk_Language_id = @languageId
WHERE st.fk_SURVEY_Base_SurveyOnline_id = @onlineId
UNION ALL
SELECT 2, q.fk_SURVEY_Base_StructureOnline_id, COALESCE(q.fk_SURVEY_Base_QuestionOnline_id_Parent, 0), q.SURVEY_Base_QuestionOnline_id, 0, t.Name, 0, t.Comment, t.Header, 0, q.IsContactInfo, NULL, NULL, st.Position, q.Position, 0
FROM SURVEY_Base_QuestionOnline q JOIN SURVEY_Base_StructureOnline st ON st.SURVEY_Base_StructureOnline_id = q.fk_SURVEY_Base_StructureOnline_id
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'QO' AND t.fk_id = q.SURVEY_Base_QuestionOnline_id AND t.fk_Language_id = @languageId
WHERE q.fk_SURVEY_Base_SurveyOnline_id = @onlineId
UNION ALL
SELECT 3, q.fk_SURVEY_Base_StructureOnline_id, COALESCE(q.fk_SURVEY_Base_QuestionOnline_id_Parent, 0), q.SURVEY_Base_QuestionOnline_id, a.SURVEY_Base_AnswerOnline_id, t.Name, a.fk_SURVEY_Code_AnswerType_id,
       NULL, NULL, CASE WHEN a.fk_SURVEY_Code_AnswerType_id = 2 THEN 1 ELSE 0 END, q.IsContactInfo, v.Answered_Date, v.SurveyValue, st.Position, q.Position, v.SURVEY_Data_SurveyResult_id
FROM SURVEY_Data_SurveyResult v
JOIN SURVEY_Base_QuestionOnline q ON q.fk_SURVEY_Base_Question_id = v.fk_SURVEY_Base_Question_id AND q.fk_SURVEY_Base_SurveyOnline_id = @onlineId
JOIN SURVEY_Base_StructureOnline st ON st.SURVEY_Base_StructureOnline_id = q.fk_SURVEY_Base_StructureOnline_id
JOIN SURVEY_Base_AnswerOnline a ON a.fk_SURVEY_Base_Answer_id = v.fk_SURVEY_Base_Answer_id AND a.fk_SURVEY_Base_SurveyOnline_id = @onlineId
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'AO' AND t.fk_id = a.SURVEY_Base_AnswerOnline_id AND t.fk_Language_id = @languageId
WHERE v.fk_SURVEY_Data_SurveyResultSummary_id = @summaryId
  AND (@dateFrom IS NULL OR v.Answered_Date >= @dateFrom) AND (@dateTo IS NULL OR v.Answered_Date <= @dateTo)
ORDER BY p1, p2, p3, Level;
