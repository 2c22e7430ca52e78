-- udsp_SURVEY_GetAllSurvey(@languageId): the surveys (not deleted) with their name in the language. (031/022 survey editor)
SELECT s.SURVEY_Base_Survey_id AS Id, l.SurveyName, s.Created_Date AS CreatedDate, s.TemplatePath
FROM SURVEY_Base_Survey s
LEFT JOIN SURVEY_Base_Survey_Lang l ON l.fk_SURVEY_Base_Survey_id = s.SURVEY_Base_Survey_id AND l.fk_Language_id = @languageId
WHERE s.IsDeleted = 0
ORDER BY s.SURVEY_Base_Survey_id;
