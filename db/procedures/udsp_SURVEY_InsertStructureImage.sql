-- udsp_SURVEY_InsertStructureImage(@structureId, @languageId, @name, @description, @fileName, @userId): an image of the structure; gives its id. (031/022 survey editor)
INSERT INTO SURVEY_Base_StructureImage (fk_SURVEY_Base_Structure_id, fk_Language_id, Name, Description, FileName) VALUES (@structureId, @languageId, @name, @description, @fileName);
SELECT last_insert_rowid() AS Id;
