-- udsp_SURVEY_GetStructureImageOnline(@structureOnlineId, @languageId): the images of a published page (StructureId: the page it was copied from, whose folder publishing fills). (031/022 survey editor)
SELECT i.SURVEY_Base_StructureImageOnline_id AS Id, i.Name, i.Description, i.FileName, st.fk_SURVEY_Base_Structure_id AS StructureId, st.ImageFolderPath
FROM SURVEY_Base_StructureImageOnline i JOIN SURVEY_Base_StructureOnline st ON st.SURVEY_Base_StructureOnline_id = i.fk_SURVEY_Base_StructureOnline_id
WHERE i.fk_SURVEY_Base_StructureOnline_id = @structureOnlineId AND i.fk_Language_id = @languageId ORDER BY i.SURVEY_Base_StructureImageOnline_id;
