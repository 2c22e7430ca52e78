-- udsp_SURVEY_GetAnswerType(@languageId): the answer types. (031/022 survey editor)
SELECT SURVEY_Code_AnswerType_id AS Id, AnswerTypeName FROM SURVEY_Code_AnswerType ORDER BY SURVEY_Code_AnswerType_id;
