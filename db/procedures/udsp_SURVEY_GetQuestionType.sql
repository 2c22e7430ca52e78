-- udsp_SURVEY_GetQuestionType(@languageId): the question types and their templates. (031/022 survey editor)
SELECT SURVEY_Code_QuestionType_id AS QuestionTypeId, TemplatePath, Name FROM SURVEY_Code_QuestionType ORDER BY SURVEY_Code_QuestionType_id;
