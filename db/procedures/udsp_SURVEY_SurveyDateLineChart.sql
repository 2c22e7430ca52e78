-- udsp_SURVEY_SurveyDateLineChart(@surveyId, @dateFrom, @dateTo, @languageId): the number of people who started a survey (a published version's id) per day. (031/022 survey editor)
SELECT COUNT(*) AS PersonCount, strftime('%d.%m.%Y', Started_Date) AS StartDate, date(Started_Date) AS Date4Order
FROM SURVEY_Data_SurveyResultSummary
WHERE fk_SURVEY_Base_SurveyOnline_id = @surveyId
  AND (@dateFrom IS NULL OR Started_Date >= @dateFrom) AND (@dateTo IS NULL OR Started_Date <= @dateTo)
GROUP BY date(Started_Date) ORDER BY date(Started_Date);
