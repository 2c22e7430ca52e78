-- udsp_SURVEY_InsertStructure(@surveyId, @languageId, @structureName, @userId, @templatePath, @imageFolderPath, @position): a new structure at the end (or the position given); gives its id. (031/022 survey editor)
DECLARE @pos INT;
SET @pos = COALESCE(@position, (SELECT COALESCE(MAX(Position), 0) + 1 FROM SURVEY_Base_Structure WHERE fk_SURVEY_Base_Survey_id = @surveyId));
INSERT INTO SURVEY_Base_Structure (fk_SURVEY_Base_Survey_id, Position, TemplatePath, ImageFolderPath) VALUES (@surveyId, @pos, @templatePath, @imageFolderPath);
DECLARE @id INT;
SET @id = last_insert_rowid();
DELETE FROM SURVEY_Base_Text_Lang WHERE Kind = 'S' AND fk_id = @id AND fk_Language_id = @languageId;
INSERT INTO SURVEY_Base_Text_Lang (Kind, fk_id, fk_Language_id, Name) VALUES ('S', @id, @languageId, @structureName);
SELECT @id AS Id;
