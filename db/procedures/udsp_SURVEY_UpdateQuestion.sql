-- udsp_SURVEY_UpdateQuestion(@id, @languageId, @questionName, @calculateAnswerAverage, @isContactInfo, @comment, @header, @userId, @questionTypeId, @position): changes a question and its texts in the language. (031/022 survey editor)
UPDATE SURVEY_Base_Question SET CalculateAnswerAverage = COALESCE(@calculateAnswerAverage, 0), IsContactInfo = COALESCE(@isContactInfo, 0),
    fk_SURVEY_Code_QuestionType_id = @questionTypeId, Position = COALESCE(@position, Position)
WHERE SURVEY_Base_Question_id = @id;
DELETE FROM SURVEY_Base_Text_Lang WHERE Kind = 'Q' AND fk_id = @id AND fk_Language_id = @languageId;
INSERT INTO SURVEY_Base_Text_Lang (Kind, fk_id, fk_Language_id, Name, Comment, Header) VALUES ('Q', @id, @languageId, @questionName, @comment, @header);
