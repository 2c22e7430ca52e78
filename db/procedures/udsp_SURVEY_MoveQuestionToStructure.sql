-- udsp_SURVEY_MoveQuestionToStructure(@questionId, @structureId, @userId, @position): makes the question a top question of the structure, at the end unless a position is given. (031/022 survey editor)
UPDATE SURVEY_Base_Question SET fk_SURVEY_Base_Question_id_Parent = NULL, fk_SURVEY_Base_Structure_id = @structureId,
    Position = COALESCE(@position, (SELECT COALESCE(MAX(Position), 0) + 1 FROM SURVEY_Base_Question WHERE fk_SURVEY_Base_Structure_id = @structureId AND fk_SURVEY_Base_Question_id_Parent IS NULL))
WHERE SURVEY_Base_Question_id = @questionId;
