-- udsp_SURVEY_InsertSurvey(@surveyName, @languageId, @userId, @templatePath): a new survey; gives its id and creation date. (031/022 survey editor)
INSERT INTO SURVEY_Base_Survey (TemplatePath, Created_Date, UserID_Created) VALUES (@templatePath, datetime('now','localtime'), @userId);
DECLARE @id INT;
SET @id = last_insert_rowid();
INSERT INTO SURVEY_Base_Survey_Lang (fk_SURVEY_Base_Survey_id, fk_Language_id, SurveyName) VALUES (@id, @languageId, @surveyName);
SELECT SURVEY_Base_Survey_id AS Id, Created_Date AS CreatedDate FROM SURVEY_Base_Survey WHERE SURVEY_Base_Survey_id = @id;
