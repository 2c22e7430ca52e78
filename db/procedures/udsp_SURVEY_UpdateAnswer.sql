-- udsp_SURVEY_UpdateAnswer(@surveyId, @id, @answerTypeId, @answerName, @value, @languageId, @userId): changes an answer and its text in the language. (031/022 survey editor)
UPDATE SURVEY_Base_Answer SET fk_SURVEY_Code_AnswerType_id = @answerTypeId WHERE SURVEY_Base_Answer_id = @id;
DELETE FROM SURVEY_Base_Text_Lang WHERE Kind = 'A' AND fk_id = @id AND fk_Language_id = @languageId;
INSERT INTO SURVEY_Base_Text_Lang (Kind, fk_id, fk_Language_id, Name, Value) VALUES ('A', @id, @languageId, @answerName, @value);
