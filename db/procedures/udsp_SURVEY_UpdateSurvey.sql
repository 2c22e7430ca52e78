-- udsp_SURVEY_UpdateSurvey(@id, @surveyName, @languageId, @userId, @templatePath): the survey's name in the language and its template. (031/022 survey editor)
UPDATE SURVEY_Base_Survey SET TemplatePath = @templatePath, Date_Modified = datetime('now','localtime'), UserID_Modified = @userId WHERE SURVEY_Base_Survey_id = @id;
DELETE FROM SURVEY_Base_Survey_Lang WHERE fk_SURVEY_Base_Survey_id = @id AND fk_Language_id = @languageId;
INSERT INTO SURVEY_Base_Survey_Lang (fk_SURVEY_Base_Survey_id, fk_Language_id, SurveyName) VALUES (@id, @languageId, @surveyName);
