-- udsp_SURVEY_UpdateAnswerValue(@surveyId, @id, @languageId, @answerValue, @answerText, @userId, @position): changes a value of an answer. (031/022 survey editor)
UPDATE SURVEY_Base_AnswerValue SET Position = COALESCE(@position, Position) WHERE SURVEY_Base_AnswerValue_id = @id;
DELETE FROM SURVEY_Base_Text_Lang WHERE Kind = 'V' AND fk_id = @id AND fk_Language_id = @languageId;
INSERT INTO SURVEY_Base_Text_Lang (Kind, fk_id, fk_Language_id, Name, Value) VALUES ('V', @id, @languageId, @answerText, @answerValue);
