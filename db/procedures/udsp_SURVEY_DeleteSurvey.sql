-- udsp_SURVEY_DeleteSurvey(@id, @userId): marks the survey deleted (its published versions and results stay). (031/022 survey editor)
UPDATE SURVEY_Base_Survey SET IsDeleted = 1, Date_Modified = datetime('now','localtime'), UserID_Modified = @userId WHERE SURVEY_Base_Survey_id = @id;
