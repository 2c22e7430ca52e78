-- udsp_SURVEY_GetQuestionContactFieldOnline(@questionOnlineId, @languageId): the contact field a published question fills. (031/022 survey editor)
SELECT fk_SURVEY_Base_QuestionOnline_id AS Id, ContactFieldName, IsMandatory, ValidationMessage FROM SURVEY_Base_QuestionContactFieldOnline
WHERE fk_SURVEY_Base_QuestionOnline_id = @questionOnlineId AND fk_SURVEY_Base_AnswerOnline_id = 0 AND fk_Language_id = @languageId;
