-- udsp_SURVEY_GetAnswerValueByAnswer(@totalAnswerValue OUTPUT, @surveyId, @answerId, @languageId, @pageIndex, @pageSize): one page of the answer's values in order; totalAnswerValue counts them all. (031/022 survey editor)
SELECT v.fk_SURVEY_Base_Answer_id AS AnswerId, v.SURVEY_Base_AnswerValue_id AS Id, t.Value AS AnswerValue, t.Name AS AnswerText, v.Position
FROM SURVEY_Base_AnswerValue v
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'V' AND t.fk_id = v.SURVEY_Base_AnswerValue_id AND t.fk_Language_id = @languageId
WHERE v.fk_SURVEY_Base_Answer_id = @answerId
ORDER BY v.Position, v.SURVEY_Base_AnswerValue_id
LIMIT COALESCE(@pageSize, 10) OFFSET COALESCE(@pageIndex, 0) * COALESCE(@pageSize, 10);
SELECT COUNT(*) AS [@totalAnswerValue] FROM SURVEY_Base_AnswerValue WHERE fk_SURVEY_Base_Answer_id = @answerId;
