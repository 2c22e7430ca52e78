-- udsp_SURVEY_UpdateDependency(@id, @questionId, @answerId, @userId): changes a dependency. (031/022 survey editor)
UPDATE SURVEY_Base_Dependency SET fk_SURVEY_Base_Question_id = @questionId, fk_SURVEY_Base_Answer_id = @answerId WHERE SURVEY_Base_Dependency_id = @id;
