-- udsp_SURVEY_GetQuestionAnswerContactFieldOnline(@questionOnlineId, @answerOnlineId, @languageId): the contact field an answer of a published question fills. (031/022 survey editor)
SELECT fk_SURVEY_Base_Question_id AS Id, ContactFieldName, IsMandatory, FieldType, ValidationMessage FROM SURVEY_Base_QuestionContactField
WHERE fk_SURVEY_Base_Question_id = @questionOnlineId AND fk_SURVEY_Base_Answer_id = @answerOnlineId AND fk_Language_id = @languageId;
