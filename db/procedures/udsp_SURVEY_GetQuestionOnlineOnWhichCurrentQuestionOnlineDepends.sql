-- udsp_SURVEY_GetQuestionOnlineOnWhichCurrentQuestionOnlineDepends(@questionOnlineId, @languageId): the questions and answers a published question depends on. (031/022 survey editor)
DECLARE @parentId INT;
DECLARE @isStructure INT;
SET @parentId = @questionOnlineId;
SET @isStructure = 0;
SELECT DISTINCT q.SURVEY_Base_Question_id AS Id, d.fk_SURVEY_Base_Answer_id AS AnswerId, t.Name AS QuestionName, q.Position, qt.TemplatePath
FROM SURVEY_Base_DependencyGroup g
JOIN SURVEY_Base_Dependency d ON d.fk_SURVEY_Base_DependencyGroup_id = g.SURVEY_Base_DependencyGroup_id
JOIN SURVEY_Base_Question q ON q.SURVEY_Base_Question_id = d.fk_SURVEY_Base_Question_id
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'Q' AND t.fk_id = q.SURVEY_Base_Question_id AND t.fk_Language_id = @languageId
LEFT JOIN SURVEY_Code_QuestionType qt ON qt.SURVEY_Code_QuestionType_id = q.fk_SURVEY_Code_QuestionType_id
WHERE g.SURVEY_Base_DependencyGroup_id IN (WITH RECURSIVE gs(id) AS (
    SELECT SURVEY_Base_DependencyGroup_id FROM SURVEY_Base_DependencyGroup WHERE fk_Parent_id = @parentId AND IsStructure = @isStructure
    UNION ALL SELECT c.SURVEY_Base_DependencyGroup_id FROM SURVEY_Base_DependencyGroup c JOIN gs ON c.fk_SURVEY_Base_DependencyGroup_id_Parent = gs.id) SELECT id FROM gs)
ORDER BY q.Position;
