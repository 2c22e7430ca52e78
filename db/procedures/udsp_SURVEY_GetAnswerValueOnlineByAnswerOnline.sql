-- udsp_SURVEY_GetAnswerValueOnlineByAnswerOnline(@answerOnlineId, @languageId): the values of a published answer in order. (031/022 survey editor)
SELECT v.SURVEY_Base_AnswerValueOnline_id AS Id, t.Value AS AnswerValue, t.Name AS AnswerText, v.Position
FROM SURVEY_Base_AnswerValueOnline v
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'VO' AND t.fk_id = v.SURVEY_Base_AnswerValueOnline_id AND t.fk_Language_id = @languageId
WHERE v.fk_SURVEY_Base_AnswerOnline_id = @answerOnlineId
ORDER BY v.Position, v.SURVEY_Base_AnswerValueOnline_id;
