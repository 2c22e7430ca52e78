-- udsp_SURVEY_GenerateSurveyOnline(@id, @userId): publishes the survey: a new online version with its name in each language and a copy of its pages (texts, images), questions, answers with their values, dependencies and contact fields, each copy naming the id it was copied from; gives its id. (031/022 survey editor)
INSERT INTO SURVEY_Base_SurveyOnline (fk_SURVEY_Base_Survey_id, Publication_Date, TemplatePath, UserID_Created)
SELECT SURVEY_Base_Survey_id, datetime('now','localtime'), TemplatePath, @userId FROM SURVEY_Base_Survey WHERE SURVEY_Base_Survey_id = @id AND IsDeleted = 0;
DECLARE @onlineId INT;
SET @onlineId = (SELECT MAX(SURVEY_Base_SurveyOnline_id) FROM SURVEY_Base_SurveyOnline WHERE fk_SURVEY_Base_Survey_id = @id);
INSERT INTO SURVEY_Base_SurveyOnline_Lang (fk_SURVEY_Base_SurveyOnline_id, fk_Language_id, SurveyName)
SELECT @onlineId, fk_Language_id, SurveyName FROM SURVEY_Base_Survey_Lang WHERE fk_SURVEY_Base_Survey_id = @id;
-- pages
INSERT INTO SURVEY_Base_StructureOnline (fk_SURVEY_Base_SurveyOnline_id, fk_SURVEY_Base_Structure_id, Position, TemplatePath, ImageFolderPath)
SELECT @onlineId, SURVEY_Base_Structure_id, Position, TemplatePath, ImageFolderPath FROM SURVEY_Base_Structure WHERE fk_SURVEY_Base_Survey_id = @id;
INSERT INTO SURVEY_Base_StructureTextOnline (fk_SURVEY_Base_StructureOnline_id, fk_Language_id, Name, Value)
SELECT so.SURVEY_Base_StructureOnline_id, x.fk_Language_id, x.Name, x.Value
FROM SURVEY_Base_StructureOnline so JOIN SURVEY_Base_StructureText x ON x.fk_SURVEY_Base_Structure_id = so.fk_SURVEY_Base_Structure_id
WHERE so.fk_SURVEY_Base_SurveyOnline_id = @onlineId ORDER BY x.SURVEY_Base_StructureText_id;
INSERT INTO SURVEY_Base_StructureImageOnline (fk_SURVEY_Base_StructureOnline_id, fk_Language_id, Name, Description, FileName)
SELECT so.SURVEY_Base_StructureOnline_id, x.fk_Language_id, x.Name, x.Description, x.FileName
FROM SURVEY_Base_StructureOnline so JOIN SURVEY_Base_StructureImage x ON x.fk_SURVEY_Base_Structure_id = so.fk_SURVEY_Base_Structure_id
WHERE so.fk_SURVEY_Base_SurveyOnline_id = @onlineId ORDER BY x.SURVEY_Base_StructureImage_id;
-- questions, then each sub-question's parent among the copies
INSERT INTO SURVEY_Base_QuestionOnline (fk_SURVEY_Base_SurveyOnline_id, fk_SURVEY_Base_Question_id, fk_SURVEY_Base_StructureOnline_id,
    fk_SURVEY_Code_QuestionType_id, Position, CalculateAnswerAverage, IsContactInfo)
SELECT @onlineId, q.SURVEY_Base_Question_id, so.SURVEY_Base_StructureOnline_id, q.fk_SURVEY_Code_QuestionType_id, q.Position, q.CalculateAnswerAverage, q.IsContactInfo
FROM SURVEY_Base_Question q JOIN SURVEY_Base_StructureOnline so ON so.fk_SURVEY_Base_Structure_id = q.fk_SURVEY_Base_Structure_id
WHERE so.fk_SURVEY_Base_SurveyOnline_id = @onlineId ORDER BY q.SURVEY_Base_Question_id;
UPDATE SURVEY_Base_QuestionOnline SET fk_SURVEY_Base_QuestionOnline_id_Parent = (SELECT p.SURVEY_Base_QuestionOnline_id
    FROM SURVEY_Base_Question q JOIN SURVEY_Base_QuestionOnline p ON p.fk_SURVEY_Base_Question_id = q.fk_SURVEY_Base_Question_id_Parent
    WHERE q.SURVEY_Base_Question_id = SURVEY_Base_QuestionOnline.fk_SURVEY_Base_Question_id AND p.fk_SURVEY_Base_SurveyOnline_id = @onlineId)
WHERE fk_SURVEY_Base_SurveyOnline_id = @onlineId;
-- answers with their values and their places on the questions
INSERT INTO SURVEY_Base_AnswerOnline (fk_SURVEY_Base_SurveyOnline_id, fk_SURVEY_Base_Answer_id, fk_SURVEY_Code_AnswerType_id)
SELECT @onlineId, SURVEY_Base_Answer_id, fk_SURVEY_Code_AnswerType_id FROM SURVEY_Base_Answer WHERE fk_SURVEY_Base_Survey_id = @id ORDER BY SURVEY_Base_Answer_id;
INSERT INTO SURVEY_Base_AnswerValueOnline (fk_SURVEY_Base_AnswerOnline_id, fk_SURVEY_Base_AnswerValue_id, Position)
SELECT ao.SURVEY_Base_AnswerOnline_id, v.SURVEY_Base_AnswerValue_id, v.Position
FROM SURVEY_Base_AnswerOnline ao JOIN SURVEY_Base_AnswerValue v ON v.fk_SURVEY_Base_Answer_id = ao.fk_SURVEY_Base_Answer_id
WHERE ao.fk_SURVEY_Base_SurveyOnline_id = @onlineId ORDER BY v.SURVEY_Base_AnswerValue_id;
INSERT INTO SURVEY_Base_QuestionAnswerOnline (fk_SURVEY_Base_QuestionOnline_id, fk_SURVEY_Base_AnswerOnline_id, Position)
SELECT qo.SURVEY_Base_QuestionOnline_id, ao.SURVEY_Base_AnswerOnline_id, qa.Position
FROM SURVEY_Base_QuestionAnswer qa
JOIN SURVEY_Base_QuestionOnline qo ON qo.fk_SURVEY_Base_Question_id = qa.fk_SURVEY_Base_Question_id AND qo.fk_SURVEY_Base_SurveyOnline_id = @onlineId
JOIN SURVEY_Base_AnswerOnline ao ON ao.fk_SURVEY_Base_Answer_id = qa.fk_SURVEY_Base_Answer_id AND ao.fk_SURVEY_Base_SurveyOnline_id = @onlineId
ORDER BY qa.SURVEY_Base_QuestionAnswer_id;
-- the texts of pages, questions, answers and values in every language
INSERT INTO SURVEY_Base_Text_Lang (Kind, fk_id, fk_Language_id, Name, Comment, Header, Value)
SELECT 'SO', so.SURVEY_Base_StructureOnline_id, t.fk_Language_id, t.Name, t.Comment, t.Header, t.Value
FROM SURVEY_Base_StructureOnline so JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'S' AND t.fk_id = so.fk_SURVEY_Base_Structure_id WHERE so.fk_SURVEY_Base_SurveyOnline_id = @onlineId
UNION ALL
SELECT 'QO', qo.SURVEY_Base_QuestionOnline_id, t.fk_Language_id, t.Name, t.Comment, t.Header, t.Value
FROM SURVEY_Base_QuestionOnline qo JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'Q' AND t.fk_id = qo.fk_SURVEY_Base_Question_id WHERE qo.fk_SURVEY_Base_SurveyOnline_id = @onlineId
UNION ALL
SELECT 'AO', ao.SURVEY_Base_AnswerOnline_id, t.fk_Language_id, t.Name, t.Comment, t.Header, t.Value
FROM SURVEY_Base_AnswerOnline ao JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'A' AND t.fk_id = ao.fk_SURVEY_Base_Answer_id WHERE ao.fk_SURVEY_Base_SurveyOnline_id = @onlineId
UNION ALL
SELECT 'VO', vo.SURVEY_Base_AnswerValueOnline_id, t.fk_Language_id, t.Name, t.Comment, t.Header, t.Value
FROM SURVEY_Base_AnswerValueOnline vo JOIN SURVEY_Base_AnswerOnline ao ON ao.SURVEY_Base_AnswerOnline_id = vo.fk_SURVEY_Base_AnswerOnline_id
JOIN SURVEY_Base_Text_Lang t ON t.Kind = 'V' AND t.fk_id = vo.fk_SURVEY_Base_AnswerValue_id WHERE ao.fk_SURVEY_Base_SurveyOnline_id = @onlineId;
-- the contact fields that questions and their answers fill
INSERT INTO SURVEY_Base_QuestionContactFieldOnline (fk_SURVEY_Base_QuestionOnline_id, fk_SURVEY_Base_AnswerOnline_id, fk_Language_id, ContactFieldName, IsMandatory, FieldType, ValidationMessage)
SELECT qo.SURVEY_Base_QuestionOnline_id, COALESCE(ao.SURVEY_Base_AnswerOnline_id, 0), c.fk_Language_id, c.ContactFieldName, c.IsMandatory, c.FieldType, c.ValidationMessage
FROM SURVEY_Base_QuestionContactField c
JOIN SURVEY_Base_QuestionOnline qo ON qo.fk_SURVEY_Base_Question_id = c.fk_SURVEY_Base_Question_id AND qo.fk_SURVEY_Base_SurveyOnline_id = @onlineId
LEFT JOIN SURVEY_Base_AnswerOnline ao ON ao.fk_SURVEY_Base_Answer_id = c.fk_SURVEY_Base_Answer_id AND ao.fk_SURVEY_Base_SurveyOnline_id = @onlineId
WHERE c.fk_SURVEY_Base_Answer_id = 0 OR ao.SURVEY_Base_AnswerOnline_id IS NOT NULL;
-- the dependency groups of the pages and questions with the groups under them, then their parents and dependencies among the copies
INSERT INTO SURVEY_Base_DependencyGroupOnline (fk_SURVEY_Base_SurveyOnline_id, fk_SURVEY_Base_DependencyGroup_id, IsStructure, fk_SURVEY_Code_GroupType_id, fk_Parent_id)
SELECT @onlineId, g.SURVEY_Base_DependencyGroup_id, g.IsStructure, g.fk_SURVEY_Code_GroupType_id,
       CASE WHEN g.IsStructure = 1 THEN (SELECT SURVEY_Base_StructureOnline_id FROM SURVEY_Base_StructureOnline WHERE fk_SURVEY_Base_SurveyOnline_id = @onlineId AND fk_SURVEY_Base_Structure_id = g.fk_Parent_id)
            WHEN g.IsStructure = 0 THEN (SELECT SURVEY_Base_QuestionOnline_id FROM SURVEY_Base_QuestionOnline WHERE fk_SURVEY_Base_SurveyOnline_id = @onlineId AND fk_SURVEY_Base_Question_id = g.fk_Parent_id) END
FROM SURVEY_Base_DependencyGroup g
WHERE g.SURVEY_Base_DependencyGroup_id IN (WITH RECURSIVE gs(id) AS (
    SELECT SURVEY_Base_DependencyGroup_id FROM SURVEY_Base_DependencyGroup
    WHERE (IsStructure = 1 AND fk_Parent_id IN (SELECT fk_SURVEY_Base_Structure_id FROM SURVEY_Base_StructureOnline WHERE fk_SURVEY_Base_SurveyOnline_id = @onlineId))
       OR (IsStructure = 0 AND fk_Parent_id IN (SELECT fk_SURVEY_Base_Question_id FROM SURVEY_Base_QuestionOnline WHERE fk_SURVEY_Base_SurveyOnline_id = @onlineId))
    UNION ALL SELECT c.SURVEY_Base_DependencyGroup_id FROM SURVEY_Base_DependencyGroup c JOIN gs ON c.fk_SURVEY_Base_DependencyGroup_id_Parent = gs.id) SELECT id FROM gs)
ORDER BY g.SURVEY_Base_DependencyGroup_id;
UPDATE SURVEY_Base_DependencyGroupOnline SET fk_SURVEY_Base_DependencyGroupOnline_id_Parent = (SELECT p.SURVEY_Base_DependencyGroupOnline_id
    FROM SURVEY_Base_DependencyGroup g JOIN SURVEY_Base_DependencyGroupOnline p ON p.fk_SURVEY_Base_DependencyGroup_id = g.fk_SURVEY_Base_DependencyGroup_id_Parent
    WHERE g.SURVEY_Base_DependencyGroup_id = SURVEY_Base_DependencyGroupOnline.fk_SURVEY_Base_DependencyGroup_id AND p.fk_SURVEY_Base_SurveyOnline_id = @onlineId)
WHERE fk_SURVEY_Base_SurveyOnline_id = @onlineId;
INSERT INTO SURVEY_Base_DependencyOnline (fk_SURVEY_Base_DependencyGroupOnline_id, fk_SURVEY_Base_QuestionOnline_id, fk_SURVEY_Base_AnswerOnline_id)
SELECT dg.SURVEY_Base_DependencyGroupOnline_id, qo.SURVEY_Base_QuestionOnline_id, ao.SURVEY_Base_AnswerOnline_id
FROM SURVEY_Base_Dependency d
JOIN SURVEY_Base_DependencyGroupOnline dg ON dg.fk_SURVEY_Base_DependencyGroup_id = d.fk_SURVEY_Base_DependencyGroup_id AND dg.fk_SURVEY_Base_SurveyOnline_id = @onlineId
LEFT JOIN SURVEY_Base_QuestionOnline qo ON qo.fk_SURVEY_Base_Question_id = d.fk_SURVEY_Base_Question_id AND qo.fk_SURVEY_Base_SurveyOnline_id = @onlineId
LEFT JOIN SURVEY_Base_AnswerOnline ao ON ao.fk_SURVEY_Base_Answer_id = d.fk_SURVEY_Base_Answer_id AND ao.fk_SURVEY_Base_SurveyOnline_id = @onlineId
ORDER BY d.SURVEY_Base_Dependency_id;
SELECT @onlineId AS Id;
