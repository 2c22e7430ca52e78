-- udsp_SURVEY_GetContactInfosBySurveyOnline(@surveyOnlineId, @languageId): per filled-in survey of a published version: a row for the respondent (IsContactInfo 1) and a row per answer given outside the contact questions (whose address the respondent row carries), under the version's question and answer. (031/022 survey editor)
SELECT SURVEY_Data_SurveyResultSummary_id AS SummaryId, fk_Contact_id AS ContactId, 0 AS QuestionOnlineId, 0 AS AnswerOnlineId, NULL AS SurveyValue, 1 AS IsContactInfo, 0 AS AnswerTypeId
FROM SURVEY_Data_SurveyResultSummary WHERE fk_SURVEY_Base_SurveyOnline_id = @surveyOnlineId
UNION ALL
SELECT r.SURVEY_Data_SurveyResultSummary_id, r.fk_Contact_id, q.SURVEY_Base_QuestionOnline_id, a.SURVEY_Base_AnswerOnline_id, v.SurveyValue, 0, a.fk_SURVEY_Code_AnswerType_id
FROM SURVEY_Data_SurveyResult v
JOIN SURVEY_Data_SurveyResultSummary r ON r.SURVEY_Data_SurveyResultSummary_id = v.fk_SURVEY_Data_SurveyResultSummary_id
JOIN SURVEY_Base_AnswerOnline a ON a.fk_SURVEY_Base_Answer_id = v.fk_SURVEY_Base_Answer_id AND a.fk_SURVEY_Base_SurveyOnline_id = r.fk_SURVEY_Base_SurveyOnline_id
JOIN SURVEY_Base_QuestionOnline q ON q.fk_SURVEY_Base_Question_id = v.fk_SURVEY_Base_Question_id AND q.fk_SURVEY_Base_SurveyOnline_id = r.fk_SURVEY_Base_SurveyOnline_id
WHERE r.fk_SURVEY_Base_SurveyOnline_id = @surveyOnlineId AND q.IsContactInfo = 0
ORDER BY SummaryId, IsContactInfo DESC;
