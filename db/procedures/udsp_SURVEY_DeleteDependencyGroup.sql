-- udsp_SURVEY_DeleteDependencyGroup(@id, @userId): the group with its sub-groups and their dependencies. (031/022 survey editor)
DELETE FROM SURVEY_Base_Dependency WHERE fk_SURVEY_Base_DependencyGroup_id IN
    (WITH RECURSIVE g(id) AS (SELECT @id UNION ALL SELECT d.SURVEY_Base_DependencyGroup_id FROM SURVEY_Base_DependencyGroup d JOIN g ON d.fk_SURVEY_Base_DependencyGroup_id_Parent = g.id) SELECT id FROM g);
DELETE FROM SURVEY_Base_DependencyGroup WHERE SURVEY_Base_DependencyGroup_id IN
    (WITH RECURSIVE g(id) AS (SELECT @id UNION ALL SELECT d.SURVEY_Base_DependencyGroup_id FROM SURVEY_Base_DependencyGroup d JOIN g ON d.fk_SURVEY_Base_DependencyGroup_id_Parent = g.id) SELECT id FROM g);
