-- udsp_SURVEY_GetSurveySettings(@surveyId, @languageId): settings 1..9 of the survey in the language, the default where none is saved. (031/022 survey editor)
SELECT c.SURVEY_Code_Setting_id AS Id, c.Name, COALESCE(s.Value, c.DefaultValue) AS Value
FROM SURVEY_Code_Setting c
LEFT JOIN SURVEY_Base_SurveySetting s ON s.fk_SURVEY_Code_Setting_id = c.SURVEY_Code_Setting_id
     AND s.fk_SURVEY_Base_Survey_id = @surveyId AND s.fk_Language_id = @languageId
ORDER BY c.SURVEY_Code_Setting_id;
