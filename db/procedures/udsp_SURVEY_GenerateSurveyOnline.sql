-- udsp_SURVEY_GenerateSurveyOnline(@id, @userId): publishes the survey: a new online version with its name in each language; gives its id. (031/022 survey editor)
INSERT INTO SURVEY_Base_SurveyOnline (fk_SURVEY_Base_Survey_id, Publication_Date, TemplatePath, UserID_Created)
SELECT SURVEY_Base_Survey_id, datetime('now','localtime'), TemplatePath, @userId FROM SURVEY_Base_Survey WHERE SURVEY_Base_Survey_id = @id AND IsDeleted = 0;
DECLARE @onlineId INT;
SET @onlineId = (SELECT MAX(SURVEY_Base_SurveyOnline_id) FROM SURVEY_Base_SurveyOnline WHERE fk_SURVEY_Base_Survey_id = @id);
INSERT INTO SURVEY_Base_SurveyOnline_Lang (fk_SURVEY_Base_SurveyOnline_id, fk_Language_id, SurveyName)
SELECT @onlineId, fk_Language_id, SurveyName FROM SURVEY_Base_Survey_Lang WHERE fk_SURVEY_Base_Survey_id = @id;
SELECT @onlineId AS Id;
