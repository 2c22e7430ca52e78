-- udsp_SURVEY_GetSurveySummary_Backend(@summaryId): one filled-in survey with the respondent's address. (031/022 survey editor)
SELECT * FROM SURVEY_Data_SurveyResultSummary WHERE SURVEY_Data_SurveyResultSummary_id = @summaryId;
