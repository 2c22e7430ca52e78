-- udsp_SURVEY_UpdateStructure(@id, @languageId, @structureName, @userId, @templatePath, @imageFolderPath, @position): the structure's name in the language, template, image folder and position. (031/022 survey editor)
UPDATE SURVEY_Base_Structure SET TemplatePath = @templatePath, ImageFolderPath = COALESCE(@imageFolderPath, ImageFolderPath), Position = COALESCE(@position, Position)
WHERE SURVEY_Base_Structure_id = @id;
DELETE FROM SURVEY_Base_Text_Lang WHERE Kind = 'S' AND fk_id = @id AND fk_Language_id = @languageId;
INSERT INTO SURVEY_Base_Text_Lang (Kind, fk_id, fk_Language_id, Name) VALUES ('S', @id, @languageId, @structureName);
