-- udsp_SURVEY_DeleteQuestion(@questionId, @userId): the question with its sub-questions and answer assignments. (031/022 survey editor)
DELETE FROM SURVEY_Base_QuestionAnswer WHERE fk_SURVEY_Base_Question_id IN
    (WITH RECURSIVE sub(id) AS (SELECT @questionId UNION ALL SELECT q.SURVEY_Base_Question_id FROM SURVEY_Base_Question q JOIN sub ON q.fk_SURVEY_Base_Question_id_Parent = sub.id) SELECT id FROM sub);
DELETE FROM SURVEY_Base_Question WHERE SURVEY_Base_Question_id IN
    (WITH RECURSIVE sub(id) AS (SELECT @questionId UNION ALL SELECT q.SURVEY_Base_Question_id FROM SURVEY_Base_Question q JOIN sub ON q.fk_SURVEY_Base_Question_id_Parent = sub.id) SELECT id FROM sub);
