-- udsp_SURVEY_GetQuestionAnswerContactField(@questionId, @answerId, @languageId): the contact field an answer of a question fills. (031/022 survey editor)
SELECT fk_SURVEY_Base_Question_id AS Id, ContactFieldName, IsMandatory, FieldType, ValidationMessage FROM SURVEY_Base_QuestionContactField
WHERE fk_SURVEY_Base_Question_id = @questionId AND fk_SURVEY_Base_Answer_id = @answerId AND fk_Language_id = @languageId;
