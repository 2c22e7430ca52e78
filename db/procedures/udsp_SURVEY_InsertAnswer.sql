-- udsp_SURVEY_InsertAnswer(@surveyId, @answerTypeId, @answerName, @value, @languageId, @userId): a new answer of the survey; gives its id. (031/022 survey editor)
INSERT INTO SURVEY_Base_Answer (fk_SURVEY_Base_Survey_id, fk_SURVEY_Code_AnswerType_id) VALUES (@surveyId, @answerTypeId);
DECLARE @id INT;
SET @id = last_insert_rowid();
DELETE FROM SURVEY_Base_Text_Lang WHERE Kind = 'A' AND fk_id = @id AND fk_Language_id = @languageId;
INSERT INTO SURVEY_Base_Text_Lang (Kind, fk_id, fk_Language_id, Name, Value) VALUES ('A', @id, @languageId, @answerName, @value);
SELECT @id AS Id;
