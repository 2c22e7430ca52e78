-- udsp_SURVEY_InsertDependency(@questionId, @answerId, @dependencyGroupId): a dependency (shown when that answer of that question is given) in a group; gives its id. (031/022 survey editor)
INSERT INTO SURVEY_Base_Dependency (fk_SURVEY_Base_DependencyGroup_id, fk_SURVEY_Base_Question_id, fk_SURVEY_Base_Answer_id) VALUES (@dependencyGroupId, @questionId, @answerId);
SELECT last_insert_rowid() AS Id;
