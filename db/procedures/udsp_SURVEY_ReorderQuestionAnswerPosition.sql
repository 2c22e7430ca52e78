-- udsp_SURVEY_ReorderQuestionAnswerPosition(@questionId, @answerId, @newPosition, @userId): moves the answer to the position among the question's answers. (031/022 survey editor)
UPDATE SURVEY_Base_QuestionAnswer SET Position = Position + 1
WHERE fk_SURVEY_Base_Question_id = @questionId AND fk_SURVEY_Base_Answer_id <> @answerId AND Position >= @newPosition;
UPDATE SURVEY_Base_QuestionAnswer SET Position = @newPosition WHERE fk_SURVEY_Base_Question_id = @questionId AND fk_SURVEY_Base_Answer_id = @answerId;
