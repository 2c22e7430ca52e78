-- udsp_SURVEY_DeleteQuestionAnswer(@questionId, @answerId, @userId): takes the answer off the question. (031/022 survey editor)
DELETE FROM SURVEY_Base_QuestionAnswer WHERE fk_SURVEY_Base_Question_id = @questionId AND fk_SURVEY_Base_Answer_id = @answerId;
