-- udsp_SURVEY_GetSurveyResultDetail_Text(@SurveyResultSummaryId, @SurveyQuestionOnlineId, @SurveyAnswerOnlineId): the value a respondent gave for an answer of a question. (031/022 survey editor)
SELECT SurveyValue FROM SURVEY_Data_SurveyResult
WHERE fk_SURVEY_Data_SurveyResultSummary_id = @SurveyResultSummaryId AND fk_SURVEY_Base_Question_id = @SurveyQuestionOnlineId AND fk_SURVEY_Base_Answer_id = @SurveyAnswerOnlineId;
