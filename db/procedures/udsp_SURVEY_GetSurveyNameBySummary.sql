-- udsp_SURVEY_GetSurveyNameBySummary(@summaryId, @languageId): the published version and survey name of a filled-in survey. (031/022 survey editor)
SELECT o.SURVEY_Base_SurveyOnline_id, COALESCE(ol.SurveyName, l.SurveyName) AS SurveyName
FROM SURVEY_Data_SurveyResultSummary r
JOIN SURVEY_Base_SurveyOnline o ON o.SURVEY_Base_SurveyOnline_id = r.fk_SURVEY_Base_SurveyOnline_id
LEFT JOIN SURVEY_Base_SurveyOnline_Lang ol ON ol.fk_SURVEY_Base_SurveyOnline_id = o.SURVEY_Base_SurveyOnline_id AND ol.fk_Language_id = @languageId
LEFT JOIN SURVEY_Base_Survey_Lang l ON l.fk_SURVEY_Base_Survey_id = o.fk_SURVEY_Base_Survey_id AND l.fk_Language_id = @languageId
WHERE r.SURVEY_Data_SurveyResultSummary_id = @summaryId;
