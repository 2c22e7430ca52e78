-- udsp_SURVEY_GetStructureTextOnline(@structureOnlineId, @languageId): the named texts of a published page. (031/022 survey editor)
SELECT SURVEY_Base_StructureTextOnline_id AS Id, Name, Value FROM SURVEY_Base_StructureTextOnline
WHERE fk_SURVEY_Base_StructureOnline_id = @structureOnlineId AND fk_Language_id = @languageId ORDER BY SURVEY_Base_StructureTextOnline_id;
