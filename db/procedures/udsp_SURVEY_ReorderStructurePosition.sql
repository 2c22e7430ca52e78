-- udsp_SURVEY_ReorderStructurePosition(@structureId, @newPosition, @userId): moves the structure to the position, shifting the others of its survey. (031/022 survey editor)
DECLARE @surveyId INT;
SET @surveyId = (SELECT fk_SURVEY_Base_Survey_id FROM SURVEY_Base_Structure WHERE SURVEY_Base_Structure_id = @structureId);
UPDATE SURVEY_Base_Structure SET Position = Position + 1
WHERE fk_SURVEY_Base_Survey_id = @surveyId AND Position >= @newPosition AND SURVEY_Base_Structure_id <> @structureId;
UPDATE SURVEY_Base_Structure SET Position = @newPosition WHERE SURVEY_Base_Structure_id = @structureId;
