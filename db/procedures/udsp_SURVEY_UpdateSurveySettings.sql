-- udsp_SURVEY_UpdateSurveySettings(@surveyId, @languageId, @settingId, @value, @userId): saves one setting of the survey in the language. (031/022 survey editor)
DELETE FROM SURVEY_Base_SurveySetting WHERE fk_SURVEY_Base_Survey_id = @surveyId AND fk_Language_id = @languageId AND fk_SURVEY_Code_Setting_id = @settingId;
INSERT INTO SURVEY_Base_SurveySetting (fk_SURVEY_Base_Survey_id, fk_Language_id, fk_SURVEY_Code_Setting_id, Value) VALUES (@surveyId, @languageId, @settingId, @value);
