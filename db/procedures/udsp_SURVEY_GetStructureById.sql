-- udsp_SURVEY_GetStructureById(@structureId, @languageId): one structure. (031/022 survey editor)
SELECT st.SURVEY_Base_Structure_id AS Id, t.Name AS StructureName, st.Position, st.TemplatePath, st.ImageFolderPath, st.fk_SURVEY_Base_Survey_id AS surveyId
FROM SURVEY_Base_Structure st
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'S' AND t.fk_id = st.SURVEY_Base_Structure_id AND t.fk_Language_id = @languageId
WHERE st.SURVEY_Base_Structure_id = @structureId;
