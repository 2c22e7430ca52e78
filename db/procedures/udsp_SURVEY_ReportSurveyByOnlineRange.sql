-- udsp_SURVEY_ReportSurveyByOnlineRange(@surveyOnlineIds, @progressStateIds, @languageId, @dateFrom, @dateTo): the results of published versions (comma lists of versions and progress states, a date range where one is given) as rows of the first version's pages (Level 1), questions (2) and answers (3), each with the id it was copied from: how many took part in a question, answered an answer (results name the questions and answers copied from), its share in percent and the average value of the question. (031/022 survey editor)
DECLARE @surveyId INT;
DECLARE @onlineId INT;
SET @onlineId = (SELECT MIN(SURVEY_Base_SurveyOnline_id) FROM SURVEY_Base_SurveyOnline WHERE ',' || @surveyOnlineIds || ',' LIKE '%,' || SURVEY_Base_SurveyOnline_id || ',%');
SET @surveyId = (SELECT fk_SURVEY_Base_Survey_id FROM SURVEY_Base_SurveyOnline WHERE SURVEY_Base_SurveyOnline_id = @onlineId);
WITH sums AS (SELECT SURVEY_Data_SurveyResultSummary_id FROM SURVEY_Data_SurveyResultSummary
    WHERE ',' || @surveyOnlineIds || ',' LIKE '%,' || fk_SURVEY_Base_SurveyOnline_id || ',%'
      AND (COALESCE(@progressStateIds, '') = '' OR ',' || @progressStateIds || ',' LIKE '%,' || fk_SURVEY_Code_SurveyProgressState_id || ',%')
      AND (@dateFrom IS NULL OR Started_Date >= @dateFrom) AND (@dateTo IS NULL OR Started_Date <= @dateTo)),
res AS (SELECT r.* FROM SURVEY_Data_SurveyResult r WHERE r.fk_SURVEY_Data_SurveyResultSummary_id IN (SELECT SURVEY_Data_SurveyResultSummary_id FROM sums)),
qs AS (SELECT q.*, st.Position AS StructurePosition, st.fk_SURVEY_Base_Structure_id AS StructureId, COALESCE(p.fk_SURVEY_Base_Question_id, 0) AS ParentId,
       (SELECT COUNT(DISTINCT fk_SURVEY_Data_SurveyResultSummary_id) FROM res WHERE res.fk_SURVEY_Base_Question_id = q.fk_SURVEY_Base_Question_id) AS takePart
       FROM SURVEY_Base_QuestionOnline q JOIN SURVEY_Base_StructureOnline st ON st.SURVEY_Base_StructureOnline_id = q.fk_SURVEY_Base_StructureOnline_id
       LEFT JOIN SURVEY_Base_QuestionOnline p ON p.SURVEY_Base_QuestionOnline_id = q.fk_SURVEY_Base_QuestionOnline_id_Parent
       WHERE q.fk_SURVEY_Base_SurveyOnline_id = @onlineId),
ans AS (SELECT qa.fk_SURVEY_Base_QuestionOnline_id AS QuestionOnlineId, qa.Position, a.SURVEY_Base_AnswerOnline_id, a.fk_SURVEY_Base_Answer_id, a.fk_SURVEY_Code_AnswerType_id,
       (SELECT COUNT(DISTINCT fk_SURVEY_Data_SurveyResultSummary_id) FROM res JOIN SURVEY_Base_QuestionOnline q ON q.SURVEY_Base_QuestionOnline_id = qa.fk_SURVEY_Base_QuestionOnline_id
        WHERE res.fk_SURVEY_Base_Question_id = q.fk_SURVEY_Base_Question_id AND res.fk_SURVEY_Base_Answer_id = a.fk_SURVEY_Base_Answer_id) AS answered
       FROM SURVEY_Base_QuestionAnswerOnline qa JOIN SURVEY_Base_AnswerOnline a ON a.SURVEY_Base_AnswerOnline_id = qa.fk_SURVEY_Base_AnswerOnline_id
       WHERE a.fk_SURVEY_Base_SurveyOnline_id = @onlineId)
SELECT 1 AS Level, @onlineId AS SurveyOnlineId, st.SURVEY_Base_StructureOnline_id AS StructureOnlineId, 0 AS QuestionOnlineParentId, 0 AS QuestionOnlineId, 0 AS AnswerOnlineId,
       t.Name, NULL AS TotalPersonTakePartInQuestion, NULL AS TotalPersonAnswered, NULL AS PercentAnswered, NULL AS AverageAnswered, NULL AS AnswerTypeId, NULL AS Comment, NULL AS Header,
       0 AS CalculateAnswerAverage, 0 AS HasInputValue, 0 AS IsContactInfo, @surveyId AS SurveyId, st.fk_SURVEY_Base_Structure_id AS StructureId, 0 AS QuestionParentId, 0 AS QuestionId, 0 AS AnswerId, st.Position AS p1, 0 AS p2, 0 AS p3
FROM SURVEY_Base_StructureOnline st LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'SO' AND t.fk_id = st.SURVEY_Base_StructureOnline_id AND t.fk_Language_id = @languageId
WHERE st.fk_SURVEY_Base_SurveyOnline_id = @onlineId
UNION ALL
SELECT 2, @onlineId, qs.fk_SURVEY_Base_StructureOnline_id, COALESCE(qs.fk_SURVEY_Base_QuestionOnline_id_Parent, 0), qs.SURVEY_Base_QuestionOnline_id, 0,
       t.Name, qs.takePart, NULL, NULL,
       CASE WHEN qs.CalculateAnswerAverage = 1 THEN (SELECT AVG(CAST(SurveyValue AS REAL)) FROM res WHERE res.fk_SURVEY_Base_Question_id = qs.fk_SURVEY_Base_Question_id) END,
       NULL, t.Comment, t.Header, qs.CalculateAnswerAverage, 0, qs.IsContactInfo, @surveyId, qs.StructureId, qs.ParentId, qs.fk_SURVEY_Base_Question_id, 0,
       qs.StructurePosition, qs.Position, 0
FROM qs LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'QO' AND t.fk_id = qs.SURVEY_Base_QuestionOnline_id AND t.fk_Language_id = @languageId
UNION ALL
SELECT 3, @onlineId, qs.fk_SURVEY_Base_StructureOnline_id, COALESCE(qs.fk_SURVEY_Base_QuestionOnline_id_Parent, 0), qs.SURVEY_Base_QuestionOnline_id, ans.SURVEY_Base_AnswerOnline_id,
       t.Name, qs.takePart, ans.answered, CASE WHEN qs.takePart > 0 THEN ROUND(100.0 * ans.answered / qs.takePart, 2) ELSE 0 END, NULL,
       ans.fk_SURVEY_Code_AnswerType_id, NULL, NULL, qs.CalculateAnswerAverage, CASE WHEN ans.fk_SURVEY_Code_AnswerType_id = 2 THEN 1 ELSE 0 END, qs.IsContactInfo,
       @surveyId, qs.StructureId, qs.ParentId, qs.fk_SURVEY_Base_Question_id, ans.fk_SURVEY_Base_Answer_id,
       qs.StructurePosition, qs.Position, ans.Position
FROM qs JOIN ans ON ans.QuestionOnlineId = qs.SURVEY_Base_QuestionOnline_id
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'AO' AND t.fk_id = ans.SURVEY_Base_AnswerOnline_id AND t.fk_Language_id = @languageId
ORDER BY p1, p2, p3, Level;
