-- udsp_SURVEY_UpdateStructureText(@id, @languageId, @name, @userId, @value): changes a named text. (031/022 survey editor)
UPDATE SURVEY_Base_StructureText SET Name = @name, Value = @value WHERE SURVEY_Base_StructureText_id = @id;
