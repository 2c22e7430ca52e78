-- udsp_SURVEY_InsertRootDependencyGroup(@parentId, @groupTypeId, @isStructure): the root dependency group of a structure (isStructure 1) or question; gives its id. (031/022 survey editor)
INSERT INTO SURVEY_Base_DependencyGroup (fk_Parent_id, IsStructure, fk_SURVEY_Code_GroupType_id) VALUES (@parentId, @isStructure, @groupTypeId);
SELECT last_insert_rowid() AS Id;
