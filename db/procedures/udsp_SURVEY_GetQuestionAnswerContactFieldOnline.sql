-- udsp_SURVEY_GetQuestionAnswerContactFieldOnline(@questionOnlineId, @answerOnlineId, @languageId): the contact field an answer of a published question fills. (031/022 survey editor)
SELECT fk_SURVEY_Base_QuestionOnline_id AS Id, ContactFieldName, IsMandatory, FieldType, ValidationMessage FROM SURVEY_Base_QuestionContactFieldOnline
WHERE fk_SURVEY_Base_QuestionOnline_id = @questionOnlineId AND fk_SURVEY_Base_AnswerOnline_id = @answerOnlineId AND fk_Language_id = @languageId;
