-- udsp_SURVEY_GetSurveysByContact(@ContactId, @LanguageId): 001 SurveyContactOverview: the surveys the contact filled in
-- (031's result summaries), the survey's name in the language, the date of participation, newest first.
SELECT IFNULL(l.SurveyName, (SELECT l2.SurveyName FROM SURVEY_Base_SurveyOnline_Lang l2
           WHERE l2.fk_SURVEY_Base_SurveyOnline_id = s.fk_SURVEY_Base_SurveyOnline_id LIMIT 1)) AS SurveyName,
       IFNULL(s.Finished_Date, s.Started_Date) AS ParticipationDate, s.SURVEY_Data_SurveyResultSummary_id AS SummaryId
FROM SURVEY_Data_SurveyResultSummary s
LEFT JOIN SURVEY_Base_SurveyOnline_Lang l ON l.fk_SURVEY_Base_SurveyOnline_id = s.fk_SURVEY_Base_SurveyOnline_id AND l.fk_Language_id = @LanguageId
WHERE s.fk_Contact_id = @ContactId
ORDER BY IFNULL(s.Finished_Date, s.Started_Date) DESC;
