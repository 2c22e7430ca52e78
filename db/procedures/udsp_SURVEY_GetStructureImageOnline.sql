-- udsp_SURVEY_GetStructureImageOnline(@structureOnlineId, @languageId): the images of a published page. (031/022 survey editor)
SELECT i.SURVEY_Base_StructureImage_id AS Id, i.Name, i.Description, i.FileName, i.fk_SURVEY_Base_Structure_id AS StructureId, st.ImageFolderPath
FROM SURVEY_Base_StructureImage i JOIN SURVEY_Base_Structure st ON st.SURVEY_Base_Structure_id = i.fk_SURVEY_Base_Structure_id
WHERE i.fk_SURVEY_Base_Structure_id = @structureOnlineId AND i.fk_Language_id = @languageId ORDER BY i.SURVEY_Base_StructureImage_id;
