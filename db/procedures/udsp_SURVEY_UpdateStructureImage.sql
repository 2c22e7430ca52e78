-- udsp_SURVEY_UpdateStructureImage(@id, @languageId, @name, @description, @fileName, @userId): changes an image (its file only where one is given). (031/022 survey editor)
UPDATE SURVEY_Base_StructureImage SET Name = @name, Description = @description, FileName = COALESCE(@fileName, FileName) WHERE SURVEY_Base_StructureImage_id = @id;
