-- udsp_SURVEY_GetStructureImageById(@id, @languageId): one image. (031/022 survey editor)
SELECT i.SURVEY_Base_StructureImage_id AS Id, i.Name, i.Description, i.FileName, i.fk_SURVEY_Base_Structure_id AS StructureId, st.ImageFolderPath
FROM SURVEY_Base_StructureImage i JOIN SURVEY_Base_Structure st ON st.SURVEY_Base_Structure_id = i.fk_SURVEY_Base_Structure_id
WHERE i.SURVEY_Base_StructureImage_id = @id;
