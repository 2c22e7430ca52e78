-- udsp_SURVEY_GetStructureBySurvey(@surveyId, @languageId): the survey's structures (pages) in order. (031/022 survey editor)
SELECT st.SURVEY_Base_Structure_id AS Id, t.Name AS StructureName, st.Position, st.TemplatePath, st.ImageFolderPath, st.fk_SURVEY_Base_Survey_id AS surveyId
FROM SURVEY_Base_Structure st
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'S' AND t.fk_id = st.SURVEY_Base_Structure_id AND t.fk_Language_id = @languageId
WHERE st.fk_SURVEY_Base_Survey_id = @surveyId
ORDER BY st.Position, st.SURVEY_Base_Structure_id;
