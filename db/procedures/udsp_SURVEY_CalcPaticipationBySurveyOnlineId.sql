-- udsp_SURVEY_CalcPaticipationBySurveyOnlineId(@surveyOnlineIds, @progressStateIds, @dateFrom, @dateTo): the number of filled-in surveys per progress state for the published versions (comma lists), in a date range where one is given. (031/022 survey editor)
SELECT fk_SURVEY_Code_SurveyProgressState_id AS ProgressState, COUNT(*) AS CalcParticipation
FROM SURVEY_Data_SurveyResultSummary
WHERE ',' || @surveyOnlineIds || ',' LIKE '%,' || fk_SURVEY_Base_SurveyOnline_id || ',%'
  AND (COALESCE(@progressStateIds, '') = '' OR ',' || @progressStateIds || ',' LIKE '%,' || fk_SURVEY_Code_SurveyProgressState_id || ',%')
  AND (@dateFrom IS NULL OR Started_Date >= @dateFrom) AND (@dateTo IS NULL OR Started_Date <= @dateTo)
GROUP BY fk_SURVEY_Code_SurveyProgressState_id;
