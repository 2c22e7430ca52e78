-- udsp_SURVEY_GetQuestionOnlineOnWhichCurrentQuestionOnlineDepends(@questionOnlineId, @languageId): the published questions and answers a published question depends on. (031/022 survey editor)
SELECT DISTINCT q.SURVEY_Base_QuestionOnline_id AS Id, d.fk_SURVEY_Base_AnswerOnline_id AS AnswerId, t.Name AS QuestionName, q.Position, qt.TemplatePath
FROM SURVEY_Base_DependencyGroupOnline g
JOIN SURVEY_Base_DependencyOnline d ON d.fk_SURVEY_Base_DependencyGroupOnline_id = g.SURVEY_Base_DependencyGroupOnline_id
JOIN SURVEY_Base_QuestionOnline q ON q.SURVEY_Base_QuestionOnline_id = d.fk_SURVEY_Base_QuestionOnline_id
LEFT JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'QO' AND t.fk_id = q.SURVEY_Base_QuestionOnline_id AND t.fk_Language_id = @languageId
LEFT JOIN SURVEY_Code_QuestionType qt ON qt.SURVEY_Code_QuestionType_id = q.fk_SURVEY_Code_QuestionType_id
WHERE g.SURVEY_Base_DependencyGroupOnline_id IN (WITH RECURSIVE gs(id) AS (
    SELECT SURVEY_Base_DependencyGroupOnline_id FROM SURVEY_Base_DependencyGroupOnline WHERE fk_Parent_id = @questionOnlineId AND IsStructure = 0
    UNION ALL SELECT c.SURVEY_Base_DependencyGroupOnline_id FROM SURVEY_Base_DependencyGroupOnline c JOIN gs ON c.fk_SURVEY_Base_DependencyGroupOnline_id_Parent = gs.id) SELECT id FROM gs)
ORDER BY q.Position;
