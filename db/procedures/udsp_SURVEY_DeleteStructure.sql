-- udsp_SURVEY_DeleteStructure(@id, @userId): the structure with its texts, images and questions. (031/022 survey editor)
DELETE FROM SURVEY_Base_QuestionAnswer WHERE fk_SURVEY_Base_Question_id IN (SELECT SURVEY_Base_Question_id FROM SURVEY_Base_Question WHERE fk_SURVEY_Base_Structure_id = @id);
DELETE FROM SURVEY_Base_Question WHERE fk_SURVEY_Base_Structure_id = @id;
DELETE FROM SURVEY_Base_StructureText WHERE fk_SURVEY_Base_Structure_id = @id;
DELETE FROM SURVEY_Base_StructureImage WHERE fk_SURVEY_Base_Structure_id = @id;
DELETE FROM SURVEY_Base_Text_Lang WHERE Kind = 'S' AND fk_id = @id;
DELETE FROM SURVEY_Base_Structure WHERE SURVEY_Base_Structure_id = @id;
