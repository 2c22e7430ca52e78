-- udsp_SURVEY_GetSurveyResultDetail_IsSelected(@SurveyResultSummaryId, @SurveyQuestionOnlineId, @SurveyAnswerOnlineId): 1 where a respondent chose the answer of a question, else 0. (031/022 survey editor)
SELECT CASE WHEN EXISTS (SELECT 1 FROM SURVEY_Data_SurveyResult WHERE fk_SURVEY_Data_SurveyResultSummary_id = @SurveyResultSummaryId
    AND fk_SURVEY_Base_Question_id = @SurveyQuestionOnlineId AND fk_SURVEY_Base_Answer_id = @SurveyAnswerOnlineId) THEN 1 ELSE 0 END AS IsSelected;
