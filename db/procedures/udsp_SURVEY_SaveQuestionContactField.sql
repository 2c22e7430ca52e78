-- udsp_SURVEY_SaveQuestionContactField(@questionId, @languageId, @contactFieldName, @isMandatory, @validationMessage, @userId): saves the contact field a question fills. (031/022 survey editor)
DELETE FROM SURVEY_Base_QuestionContactField WHERE fk_SURVEY_Base_Question_id = @questionId AND fk_SURVEY_Base_Answer_id = 0 AND fk_Language_id = @languageId;
INSERT INTO SURVEY_Base_QuestionContactField (fk_SURVEY_Base_Question_id, fk_SURVEY_Base_Answer_id, fk_Language_id, ContactFieldName, IsMandatory, ValidationMessage)
VALUES (@questionId, 0, @languageId, @contactFieldName, COALESCE(@isMandatory, 0), @validationMessage);
