-- udsp_SURVEY_GetStructureTextByStructure(@structureId, @languageId): the structure's named texts in the language. (031/022 survey editor)
SELECT SURVEY_Base_StructureText_id AS Id, Name, Value FROM SURVEY_Base_StructureText
WHERE fk_SURVEY_Base_Structure_id = @structureId AND fk_Language_id = @languageId ORDER BY SURVEY_Base_StructureText_id;
