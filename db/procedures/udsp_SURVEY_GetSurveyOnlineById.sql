-- udsp_SURVEY_GetSurveyOnlineById(@id, @languageId): a published version with the survey's name in the language. (031/022 survey editor)
SELECT o.SURVEY_Base_SurveyOnline_id AS Id, COALESCE(ol.SurveyName, l.SurveyName) AS SurveyName, o.Publication_Date AS PublicationDate, o.TemplatePath
FROM SURVEY_Base_SurveyOnline o
LEFT JOIN SURVEY_Base_SurveyOnline_Lang ol ON ol.fk_SURVEY_Base_SurveyOnline_id = o.SURVEY_Base_SurveyOnline_id AND ol.fk_Language_id = @languageId
LEFT JOIN SURVEY_Base_Survey_Lang l ON l.fk_SURVEY_Base_Survey_id = o.fk_SURVEY_Base_Survey_id AND l.fk_Language_id = @languageId
WHERE o.SURVEY_Base_SurveyOnline_id = @id;
