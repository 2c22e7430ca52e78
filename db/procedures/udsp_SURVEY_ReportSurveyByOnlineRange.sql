-- udsp_SURVEY_ReportSurveyByOnlineRange(@surveyOnlineIds, @progressStateIds, @languageId, @dateFrom, @dateTo): the results of published versions (comma lists of versions and progress states, a date range where one is given) as rows of pages (Level 1), questions (2) and answers (3): how many took part in a question, answered an answer, its share in percent and the average value of the question. (031/022 survey editor)
DECLARE @surveyId INT;
DECLARE @onlineId INT;
SET @onlineId = (SELECT MIN(SURVEY_Base_SurveyOnline_id) FROM SURVEY_Base_SurveyOnline WHERE ',' || @surveyOnlineIds || ',' LIKE '%,' || SURVEY_Base_SurveyOnline_id || ',%');
SET @surveyId = (SELECT fk_SURVEY_Base_Survey_id FROM SURVEY_Base_SurveyOnline WHERE SURVEY_Base_SurveyOnline_id = @onlineId);
WITH sums AS (SELECT SURVEY_Data_SurveyResultSummary_id FROM SURVEY_Data_SurveyResultSummary
    WHERE ',' || @surveyOnlineIds || ',' LIKE '%,' || fk_SURVEY_Base_SurveyOnline_id || ',%'
      AND (COALESCE(@progressStateIds, '') = '' OR ',' || @progressStateIds || ',' LIKE '%,' || fk_SURVEY_Code_SurveyProgressState_id || ',%')
      AND (@dateFrom IS NULL OR Started_Date >= @dateFrom) AND (@dateTo IS NULL OR Started_Date <= @dateTo)),
res AS (SELECT r.* FROM SURVEY_Data_SurveyResult r WHERE r.fk_SURVEY_Data_SurveyResultSummary_id IN (SELECT SURVEY_Data_SurveyResultSummary_id FROM sums)),
qs AS (SELECT q.*, (SELECT COUNT(DISTINCT fk_SURVEY_Data_SurveyResultSummary_id) FROM res WHERE res.fk_SURVEY_Base_Question_id = q.SURVEY_Base_Question_id) AS takePart
       FROM SURVEY_Base_Question q JOIN SURVEY_Base_Structure st ON st.SURVEY_Base_Structure_id = q.fk_SURVEY_Base_Structure_id WHERE st.fk_SURVEY_Base_Survey_id = @surveyId)
SELECT 1 AS Level, @onlineId AS SurveyOnlineId, st.SURVEY_Base_Structure_id AS StructureOnlineId, 0 AS QuestionOnlineParentId, 0 AS QuestionOnlineId, 0 AS AnswerOnlineId,
       t.Name, NULL AS TotalPersonTakePartInQuestion, NULL AS TotalPersonAnswered, NULL AS PercentAnswered, NULL AS AverageAnswered, NULL AS AnswerTypeId, NULL AS Comment, NULL AS Header,
       0 AS CalculateAnswerAverage, 0 AS HasInputValue, 0 AS IsContactInfo, @surveyId AS SurveyId, st.SURVEY_Base_Structure_id AS StructureId, 0 AS QuestionParentId, 0 AS QuestionId, 0 AS AnswerId, st.Position AS p1, 0 AS p2, 0 AS p3
FROM SURVEY_Base_Structure st LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'S' AND t.fk_id = st.SURVEY_Base_Structure_id AND t.fk_Language_id = @languageId
WHERE st.fk_SURVEY_Base_Survey_id = @surveyId
UNION ALL
SELECT 2, @onlineId, qs.fk_SURVEY_Base_Structure_id, COALESCE(qs.fk_SURVEY_Base_Question_id_Parent, 0), qs.SURVEY_Base_Question_id, 0,
       t.Name, qs.takePart, NULL, NULL,
       CASE WHEN qs.CalculateAnswerAverage = 1 THEN (SELECT AVG(CAST(SurveyValue AS REAL)) FROM res WHERE res.fk_SURVEY_Base_Question_id = qs.SURVEY_Base_Question_id) END,
       NULL, t.Comment, t.Header, qs.CalculateAnswerAverage, 0, qs.IsContactInfo, @surveyId, qs.fk_SURVEY_Base_Structure_id, COALESCE(qs.fk_SURVEY_Base_Question_id_Parent, 0), qs.SURVEY_Base_Question_id, 0,
       (SELECT Position FROM SURVEY_Base_Structure WHERE SURVEY_Base_Structure_id = qs.fk_SURVEY_Base_Structure_id), qs.Position, 0
FROM qs LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'Q' AND t.fk_id = qs.SURVEY_Base_Question_id AND t.fk_Language_id = @languageId
UNION ALL
SELECT 3, @onlineId, qs.fk_SURVEY_Base_Structure_id, COALESCE(qs.fk_SURVEY_Base_Question_id_Parent, 0), qs.SURVEY_Base_Question_id, a.SURVEY_Base_Answer_id,
       t.Name, qs.takePart, n.answered, CASE WHEN qs.takePart > 0 THEN ROUND(100.0 * n.answered / qs.takePart, 2) ELSE 0 END, NULL,
       a.fk_SURVEY_Code_AnswerType_id, NULL, NULL, qs.CalculateAnswerAverage, CASE WHEN a.fk_SURVEY_Code_AnswerType_id = 2 THEN 1 ELSE 0 END, qs.IsContactInfo,
       @surveyId, qs.fk_SURVEY_Base_Structure_id, COALESCE(qs.fk_SURVEY_Base_Question_id_Parent, 0), qs.SURVEY_Base_Question_id, a.SURVEY_Base_Answer_id,
       (SELECT Position FROM SURVEY_Base_Structure WHERE SURVEY_Base_Structure_id = qs.fk_SURVEY_Base_Structure_id), qs.Position, qa.Position
FROM qs JOIN SURVEY_Base_QuestionAnswer qa ON qa.fk_SURVEY_Base_Question_id = qs.SURVEY_Base_Question_id
JOIN SURVEY_Base_Answer a ON a.SURVEY_Base_Answer_id = qa.fk_SURVEY_Base_Answer_id
JOIN (SELECT qa2.SURVEY_Base_QuestionAnswer_id AS id, (SELECT COUNT(DISTINCT fk_SURVEY_Data_SurveyResultSummary_id) FROM res
        WHERE res.fk_SURVEY_Base_Question_id = qa2.fk_SURVEY_Base_Question_id AND res.fk_SURVEY_Base_Answer_id = qa2.fk_SURVEY_Base_Answer_id) AS answered
      FROM SURVEY_Base_QuestionAnswer qa2) n ON n.id = qa.SURVEY_Base_QuestionAnswer_id
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'A' AND t.fk_id = a.SURVEY_Base_Answer_id AND t.fk_Language_id = @languageId
ORDER BY p1, p2, p3, Level;
