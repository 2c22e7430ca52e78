-- udsp_SURVEY_Select_ListProgressStateWithIDs(@progressStateIds, @languageId): the progress states whose ids the comma list names. (031/022 survey editor)
SELECT p.SURVEY_Code_SurveyProgressState_id, l.SURVEY_Code_SurveyProgressState_Lang_id, l.fk_Language_id, l.ProgressStateName
FROM SURVEY_Code_SurveyProgressState p
LEFT JOIN SURVEY_Code_SurveyProgressState_Lang l ON l.fk_SURVEY_Code_SurveyProgressState_id = p.SURVEY_Code_SurveyProgressState_id AND l.fk_Language_id = @languageId
WHERE ',' || @progressStateIds || ',' LIKE '%,' || p.SURVEY_Code_SurveyProgressState_id || ',%'
ORDER BY p.SURVEY_Code_SurveyProgressState_id;
