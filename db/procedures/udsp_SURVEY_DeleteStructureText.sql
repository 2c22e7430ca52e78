-- udsp_SURVEY_DeleteStructureText(@id, @userId): deletes a named text. (031/022 survey editor)
DELETE FROM SURVEY_Base_StructureText WHERE SURVEY_Base_StructureText_id = @id;
