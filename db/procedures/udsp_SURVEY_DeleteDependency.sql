-- udsp_SURVEY_DeleteDependency(@id, @userId): deletes a dependency. (031/022 survey editor)
DELETE FROM SURVEY_Base_Dependency WHERE SURVEY_Base_Dependency_id = @id;
