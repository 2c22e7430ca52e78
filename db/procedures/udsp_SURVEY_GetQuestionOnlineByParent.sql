-- udsp_SURVEY_GetQuestionOnlineByParent(@parentId, @languageId): the sub-questions of a published question in order. (031/022 survey editor)
SELECT q.SURVEY_Base_QuestionOnline_id AS Id, q.Position, t.Name AS QuestionName, t.Comment, t.Header, q.CalculateAnswerAverage, q.IsContactInfo,
       q.fk_SURVEY_Code_QuestionType_id AS QuestionTypeId, qt.TemplatePath, q.fk_SURVEY_Base_Question_id AS OriginalQuestionId
FROM SURVEY_Base_QuestionOnline q
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'QO' AND t.fk_id = q.SURVEY_Base_QuestionOnline_id AND t.fk_Language_id = @languageId
LEFT JOIN SURVEY_Code_QuestionType qt ON qt.SURVEY_Code_QuestionType_id = q.fk_SURVEY_Code_QuestionType_id
WHERE q.fk_SURVEY_Base_QuestionOnline_id_Parent = @parentId
ORDER BY q.Position, q.SURVEY_Base_QuestionOnline_id;
