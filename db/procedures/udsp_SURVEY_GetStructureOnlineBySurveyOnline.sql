-- udsp_SURVEY_GetStructureOnlineBySurveyOnline(@surveyOnlineId, @languageId): the pages of a published version in order, as they were published. (031/022 survey editor)
SELECT st.SURVEY_Base_StructureOnline_id AS Id, t.Name AS StructureName, st.TemplatePath, st.Position, st.ImageFolderPath, st.fk_SURVEY_Base_Structure_id AS OriginalStructureId
FROM SURVEY_Base_StructureOnline st
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'SO' AND t.fk_id = st.SURVEY_Base_StructureOnline_id AND t.fk_Language_id = @languageId
WHERE st.fk_SURVEY_Base_SurveyOnline_id = @surveyOnlineId
ORDER BY st.Position, st.SURVEY_Base_StructureOnline_id;
