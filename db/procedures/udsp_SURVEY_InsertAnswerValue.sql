-- udsp_SURVEY_InsertAnswerValue(@surveyId, @answerId, @languageId, @answerValue, @answerText, @userId, @position): a new value of the answer, at the end unless a position is given; gives its id. (031/022 survey editor)
INSERT INTO SURVEY_Base_AnswerValue (fk_SURVEY_Base_Answer_id, Position)
SELECT @answerId, COALESCE(@position, (SELECT COALESCE(MAX(Position), 0) + 1 FROM SURVEY_Base_AnswerValue WHERE fk_SURVEY_Base_Answer_id = @answerId));
DECLARE @id INT;
SET @id = last_insert_rowid();
DELETE FROM SURVEY_Base_Text_Lang WHERE Kind = 'V' AND fk_id = @id AND fk_Language_id = @languageId;
INSERT INTO SURVEY_Base_Text_Lang (Kind, fk_id, fk_Language_id, Name, Value) VALUES ('V', @id, @languageId, @answerText, @answerValue);
SELECT @id AS Id;
