-- udsp_SURVEY_MoveAnswerToQuestion(@answerId, @currentQuestionId, @questionId, @userId, @position): moves the answer from one question to another, at the end unless a position is given. (031/022 survey editor)
DELETE FROM SURVEY_Base_QuestionAnswer WHERE fk_SURVEY_Base_Question_id = @currentQuestionId AND fk_SURVEY_Base_Answer_id = @answerId;
INSERT INTO SURVEY_Base_QuestionAnswer (fk_SURVEY_Base_Question_id, fk_SURVEY_Base_Answer_id, Position)
SELECT @questionId, @answerId, COALESCE(@position, (SELECT COALESCE(MAX(Position), 0) + 1 FROM SURVEY_Base_QuestionAnswer WHERE fk_SURVEY_Base_Question_id = @questionId));
