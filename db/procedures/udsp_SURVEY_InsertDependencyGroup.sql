-- udsp_SURVEY_InsertDependencyGroup(@parentId, @groupTypeId): a dependency group under a group; gives its id. (031/022 survey editor)
INSERT INTO SURVEY_Base_DependencyGroup (fk_SURVEY_Base_DependencyGroup_id_Parent, fk_SURVEY_Code_GroupType_id) VALUES (@parentId, @groupTypeId);
SELECT last_insert_rowid() AS Id;
