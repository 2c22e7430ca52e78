-- udsp_SURVEY_GetQuestionContactFieldOnline(@questionOnlineId, @languageId): the contact field a published question fills. (031/022 survey editor)
SELECT fk_SURVEY_Base_Question_id AS Id, ContactFieldName, IsMandatory, ValidationMessage FROM SURVEY_Base_QuestionContactField
WHERE fk_SURVEY_Base_Question_id = @questionOnlineId AND fk_SURVEY_Base_Answer_id = 0 AND fk_Language_id = @languageId;
