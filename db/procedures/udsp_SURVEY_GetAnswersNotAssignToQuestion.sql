-- udsp_SURVEY_GetAnswersNotAssignToQuestion(@totalAnswer OUTPUT, @questionId, @languageId, @answerName, @answerType, @sortColumn, @isAscending, @pageIndex, @pageSize): one page of the survey's answers not assigned to the question, filtered by type and name (sort column 1: type, else name); totalAnswer counts all that match. (031/022 survey editor)
DECLARE @surveyId INT;
SET @surveyId = (SELECT st.fk_SURVEY_Base_Survey_id FROM SURVEY_Base_Question q JOIN SURVEY_Base_Structure st ON st.SURVEY_Base_Structure_id = q.fk_SURVEY_Base_Structure_id WHERE q.SURVEY_Base_Question_id = @questionId);
CREATE TEMP TABLE IF NOT EXISTS t_answers (Id INTEGER, AnswerTypeId INTEGER, AnswerName TEXT, AnswerTypeName TEXT, Value TEXT);
DELETE FROM t_answers;
INSERT INTO t_answers
SELECT a.SURVEY_Base_Answer_id, a.fk_SURVEY_Code_AnswerType_id, t.Name, at.AnswerTypeName, t.Value
FROM SURVEY_Base_Answer a
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'A' AND t.fk_id = a.SURVEY_Base_Answer_id AND t.fk_Language_id = @languageId
LEFT JOIN SURVEY_Code_AnswerType at ON at.SURVEY_Code_AnswerType_id = a.fk_SURVEY_Code_AnswerType_id
WHERE a.fk_SURVEY_Base_Survey_id = @surveyId
  AND a.SURVEY_Base_Answer_id NOT IN (SELECT fk_SURVEY_Base_Answer_id FROM SURVEY_Base_QuestionAnswer WHERE fk_SURVEY_Base_Question_id = @questionId)
  AND (@answerType IS NULL OR a.fk_SURVEY_Code_AnswerType_id = @answerType)
  AND (@answerName IS NULL OR t.Name LIKE '%' || @answerName || '%');
SELECT Id, AnswerTypeId, AnswerName, AnswerTypeName, Value FROM t_answers
ORDER BY CASE WHEN COALESCE(@isAscending, 1) = 1 THEN (CASE WHEN @sortColumn = 1 THEN AnswerTypeName ELSE AnswerName END) END ASC,
         CASE WHEN COALESCE(@isAscending, 1) = 0 THEN (CASE WHEN @sortColumn = 1 THEN AnswerTypeName ELSE AnswerName END) END DESC, Id
LIMIT COALESCE(@pageSize, 10) OFFSET COALESCE(@pageIndex, 0) * COALESCE(@pageSize, 10);
SELECT COUNT(*) AS [@totalAnswer] FROM t_answers;
