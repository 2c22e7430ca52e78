-- udsp_SURVEY_GetSurveyResultDetail_IsSelected(@SurveyResultSummaryId, @SurveyQuestionOnlineId, @SurveyAnswerOnlineId): 1 where a respondent chose the answer of a question (of a published version; the result names the ones they were copied from), else 0. (031/022 survey editor)
SELECT CASE WHEN EXISTS (SELECT 1 FROM SURVEY_Data_SurveyResult
    WHERE fk_SURVEY_Data_SurveyResultSummary_id = @SurveyResultSummaryId
      AND fk_SURVEY_Base_Question_id = (SELECT fk_SURVEY_Base_Question_id FROM SURVEY_Base_QuestionOnline WHERE SURVEY_Base_QuestionOnline_id = @SurveyQuestionOnlineId)
      AND fk_SURVEY_Base_Answer_id = (SELECT fk_SURVEY_Base_Answer_id FROM SURVEY_Base_AnswerOnline WHERE SURVEY_Base_AnswerOnline_id = @SurveyAnswerOnlineId)) THEN 1 ELSE 0 END AS IsSelected;
