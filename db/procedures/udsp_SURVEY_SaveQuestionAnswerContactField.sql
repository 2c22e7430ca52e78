-- udsp_SURVEY_SaveQuestionAnswerContactField(@questionId, @answerId, @languageId, @contactFieldName, @isMandatory, @fieldType, @validationMessage, @userId): saves the contact field an answer of a question fills. (031/022 survey editor)
DELETE FROM SURVEY_Base_QuestionContactField WHERE fk_SURVEY_Base_Question_id = @questionId AND fk_SURVEY_Base_Answer_id = @answerId AND fk_Language_id = @languageId;
INSERT INTO SURVEY_Base_QuestionContactField (fk_SURVEY_Base_Question_id, fk_SURVEY_Base_Answer_id, fk_Language_id, ContactFieldName, IsMandatory, FieldType, ValidationMessage)
VALUES (@questionId, @answerId, @languageId, @contactFieldName, COALESCE(@isMandatory, 0), COALESCE(@fieldType, 0), @validationMessage);
