-- udsp_SURVEY_UpdateDependencyGroup(@id, @groupTypeId, @userId): changes the type of a group. (031/022 survey editor)
UPDATE SURVEY_Base_DependencyGroup SET fk_SURVEY_Code_GroupType_id = @groupTypeId WHERE SURVEY_Base_DependencyGroup_id = @id;
