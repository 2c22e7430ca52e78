-- udsp_SURVEY_GetImageLanguageTypeBySurveyId(@surveyId): 0: images per language, 1: one image folder for all languages. (031/022 survey editor)
SELECT ImageLanguageType FROM SURVEY_Base_Survey WHERE SURVEY_Base_Survey_id = @surveyId;
