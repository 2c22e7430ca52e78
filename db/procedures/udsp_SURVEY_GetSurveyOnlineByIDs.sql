-- udsp_SURVEY_GetSurveyOnlineByIDs(@surveyOnlineIds): the published versions whose ids the comma list names. (031/022 survey editor)
SELECT SURVEY_Base_SurveyOnline_id, Publication_Date FROM SURVEY_Base_SurveyOnline
WHERE ',' || @surveyOnlineIds || ',' LIKE '%,' || SURVEY_Base_SurveyOnline_id || ',%'
ORDER BY Publication_Date;
