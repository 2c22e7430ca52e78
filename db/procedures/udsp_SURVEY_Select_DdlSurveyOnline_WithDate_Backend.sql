-- udsp_SURVEY_Select_DdlSurveyOnline_WithDate_Backend(@dateFrom, @dateTo, @surveyId): the published versions of a survey, in a date range where one is given. (031/022 survey editor)
SELECT SURVEY_Base_SurveyOnline_id, Publication_Date FROM SURVEY_Base_SurveyOnline
WHERE (@surveyId IS NULL OR fk_SURVEY_Base_Survey_id = @surveyId)
  AND (@dateFrom IS NULL OR Publication_Date >= @dateFrom) AND (@dateTo IS NULL OR Publication_Date <= @dateTo)
ORDER BY Publication_Date DESC;
