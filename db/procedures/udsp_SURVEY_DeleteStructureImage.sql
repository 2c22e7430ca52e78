-- udsp_SURVEY_DeleteStructureImage(@id, @userId): deletes an image. (031/022 survey editor)
DELETE FROM SURVEY_Base_StructureImage WHERE SURVEY_Base_StructureImage_id = @id;
