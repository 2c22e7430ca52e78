-- udsp_SURVEY_InsertQuestion(@structureId, @parentId, @languageId, @questionName, @calculateAnswerAverage, @isContactInfo, @comment, @header, @userId, @questionTypeId, @position): a new question under a structure or a parent question, at the end unless a position is given; gives its id. (031/022 survey editor)
DECLARE @pos INT;
SET @pos = COALESCE(@position, (SELECT COALESCE(MAX(Position), 0) + 1 FROM SURVEY_Base_Question
    WHERE (@parentId IS NULL AND fk_SURVEY_Base_Question_id_Parent IS NULL AND fk_SURVEY_Base_Structure_id = @structureId) OR fk_SURVEY_Base_Question_id_Parent = @parentId));
INSERT INTO SURVEY_Base_Question (fk_SURVEY_Base_Structure_id, fk_SURVEY_Base_Question_id_Parent, fk_SURVEY_Code_QuestionType_id, Position, CalculateAnswerAverage, IsContactInfo)
VALUES (@structureId, @parentId, @questionTypeId, @pos, COALESCE(@calculateAnswerAverage, 0), COALESCE(@isContactInfo, 0));
DECLARE @id INT;
SET @id = last_insert_rowid();
DELETE FROM SURVEY_Base_Text_Lang WHERE Kind = 'Q' AND fk_id = @id AND fk_Language_id = @languageId;
INSERT INTO SURVEY_Base_Text_Lang (Kind, fk_id, fk_Language_id, Name, Comment, Header) VALUES ('Q', @id, @languageId, @questionName, @comment, @header);
SELECT @id AS Id;
