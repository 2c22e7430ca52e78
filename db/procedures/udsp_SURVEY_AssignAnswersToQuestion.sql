-- udsp_SURVEY_AssignAnswersToQuestion(@questionId, @answerIds, @userId, @position): assigns the answers (ids separated by commas) to the question, at the end unless a position is given. (031/022 survey editor)
INSERT INTO SURVEY_Base_QuestionAnswer (fk_SURVEY_Base_Question_id, fk_SURVEY_Base_Answer_id, Position)
SELECT @questionId, SURVEY_Base_Answer_id, COALESCE(@position, (SELECT COALESCE(MAX(Position), 0) FROM SURVEY_Base_QuestionAnswer WHERE fk_SURVEY_Base_Question_id = @questionId) + 1)
FROM SURVEY_Base_Answer
WHERE ',' || @answerIds || ',' LIKE '%,' || SURVEY_Base_Answer_id || ',%'
  AND SURVEY_Base_Answer_id NOT IN (SELECT fk_SURVEY_Base_Answer_id FROM SURVEY_Base_QuestionAnswer WHERE fk_SURVEY_Base_Question_id = @questionId);
