-- udsp_SURVEY_GetSurveyResultDetail_Text(@SurveyResultSummaryId, @SurveyQuestionOnlineId, @SurveyAnswerOnlineId): the value a respondent gave for an answer of a question (of a published version; the result names the ones they were copied from). (031/022 survey editor)
SELECT SurveyValue FROM SURVEY_Data_SurveyResult
WHERE fk_SURVEY_Data_SurveyResultSummary_id = @SurveyResultSummaryId
  AND fk_SURVEY_Base_Question_id = (SELECT fk_SURVEY_Base_Question_id FROM SURVEY_Base_QuestionOnline WHERE SURVEY_Base_QuestionOnline_id = @SurveyQuestionOnlineId)
  AND fk_SURVEY_Base_Answer_id = (SELECT fk_SURVEY_Base_Answer_id FROM SURVEY_Base_AnswerOnline WHERE SURVEY_Base_AnswerOnline_id = @SurveyAnswerOnlineId);
