-- udsp_SURVEY_GetAllDependencyAndGroupOnlineByParentGroup(@parentId, @isStructure): the dependency tree of a published page (isStructure 1) or question: a row per group (ParentId: its parent group, null at the root) and per dependency (GroupId: its group), with the published questions and answers. (031/022 survey editor)
WITH RECURSIVE g(id, parent, type) AS (
    SELECT SURVEY_Base_DependencyGroupOnline_id, NULL, fk_SURVEY_Code_GroupType_id FROM SURVEY_Base_DependencyGroupOnline
    WHERE fk_Parent_id = @parentId AND IsStructure = @isStructure AND fk_SURVEY_Base_DependencyGroupOnline_id_Parent IS NULL
    UNION ALL SELECT d.SURVEY_Base_DependencyGroupOnline_id, g.id, d.fk_SURVEY_Code_GroupType_id FROM SURVEY_Base_DependencyGroupOnline d JOIN g ON d.fk_SURVEY_Base_DependencyGroupOnline_id_Parent = g.id)
SELECT parent AS ParentId, id AS GroupId, type AS GroupTypeId, NULL AS DependencyId, NULL AS QuestionId, NULL AS AnswerId FROM g
UNION ALL
SELECT g.parent, g.id, g.type, d.SURVEY_Base_DependencyOnline_id, d.fk_SURVEY_Base_QuestionOnline_id, d.fk_SURVEY_Base_AnswerOnline_id
FROM SURVEY_Base_DependencyOnline d JOIN g ON d.fk_SURVEY_Base_DependencyGroupOnline_id = g.id;
