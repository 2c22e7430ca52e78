-- udsp_SURVEY_GetStructureOnlineBySurveyOnline(@surveyOnlineId, @languageId): the pages of a published version in order (a published version shows its survey's pages, questions and answers). (031/022 survey editor)
SELECT st.SURVEY_Base_Structure_id AS Id, t.Name AS StructureName, st.TemplatePath, st.Position, st.ImageFolderPath, st.SURVEY_Base_Structure_id AS OriginalStructureId
FROM SURVEY_Base_Structure st
JOIN SURVEY_Base_SurveyOnline o ON o.fk_SURVEY_Base_Survey_id = st.fk_SURVEY_Base_Survey_id
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'S' AND t.fk_id = st.SURVEY_Base_Structure_id AND t.fk_Language_id = @languageId
WHERE o.SURVEY_Base_SurveyOnline_id = @surveyOnlineId
ORDER BY st.Position, st.SURVEY_Base_Structure_id;
