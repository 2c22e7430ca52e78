-- udsp_SURVEY_ReorderQuestionPosition(@questionId, @newPosition, @userId): moves the question to the position among its siblings. (031/022 survey editor)
DECLARE @parent INT;
DECLARE @structure INT;
SET @parent = (SELECT fk_SURVEY_Base_Question_id_Parent FROM SURVEY_Base_Question WHERE SURVEY_Base_Question_id = @questionId);
SET @structure = (SELECT fk_SURVEY_Base_Structure_id FROM SURVEY_Base_Question WHERE SURVEY_Base_Question_id = @questionId);
UPDATE SURVEY_Base_Question SET Position = Position + 1
WHERE SURVEY_Base_Question_id <> @questionId AND Position >= @newPosition
  AND ((@parent IS NULL AND fk_SURVEY_Base_Question_id_Parent IS NULL AND fk_SURVEY_Base_Structure_id = @structure) OR fk_SURVEY_Base_Question_id_Parent = @parent);
UPDATE SURVEY_Base_Question SET Position = @newPosition WHERE SURVEY_Base_Question_id = @questionId;
