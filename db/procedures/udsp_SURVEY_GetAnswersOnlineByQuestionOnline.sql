-- udsp_SURVEY_GetAnswersOnlineByQuestionOnline(@questionOnlineId, @languageId): the answers of a published question in order. (031/022 survey editor)
SELECT a.SURVEY_Base_AnswerOnline_id AS Id, a.fk_SURVEY_Code_AnswerType_id AS AnswerTypeId, t.Name AS AnswerName, at.AnswerTypeName, t.Value
FROM SURVEY_Base_QuestionAnswerOnline qa
JOIN SURVEY_Base_AnswerOnline a ON a.SURVEY_Base_AnswerOnline_id = qa.fk_SURVEY_Base_AnswerOnline_id
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'AO' AND t.fk_id = a.SURVEY_Base_AnswerOnline_id AND t.fk_Language_id = @languageId
LEFT JOIN SURVEY_Code_AnswerType at ON at.SURVEY_Code_AnswerType_id = a.fk_SURVEY_Code_AnswerType_id
WHERE qa.fk_SURVEY_Base_QuestionOnline_id = @questionOnlineId
ORDER BY qa.Position, qa.SURVEY_Base_QuestionAnswerOnline_id;
