-- udsp_SURVEY_MoveQuestionToQuestion(@questionId, @parentQuestionId, @userId, @position): makes the question a sub-question of another, at the end unless a position is given. (031/022 survey editor)
UPDATE SURVEY_Base_Question SET fk_SURVEY_Base_Question_id_Parent = @parentQuestionId,
    fk_SURVEY_Base_Structure_id = (SELECT fk_SURVEY_Base_Structure_id FROM SURVEY_Base_Question WHERE SURVEY_Base_Question_id = @parentQuestionId),
    Position = COALESCE(@position, (SELECT COALESCE(MAX(Position), 0) + 1 FROM SURVEY_Base_Question WHERE fk_SURVEY_Base_Question_id_Parent = @parentQuestionId))
WHERE SURVEY_Base_Question_id = @questionId;
