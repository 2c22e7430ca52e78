-- udsp_SURVEY_InsertStructureText(@structureId, @languageId, @name, @userId, @value): a named text of the structure; gives its id. (031/022 survey editor)
INSERT INTO SURVEY_Base_StructureText (fk_SURVEY_Base_Structure_id, fk_Language_id, Name, Value) VALUES (@structureId, @languageId, @name, @value);
SELECT last_insert_rowid() AS Id;
