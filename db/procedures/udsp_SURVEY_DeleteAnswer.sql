-- udsp_SURVEY_DeleteAnswer(@id, @userId): the answer with its values, assignments and texts. (031/022 survey editor)
DELETE FROM SURVEY_Base_QuestionAnswer WHERE fk_SURVEY_Base_Answer_id = @id;
DELETE FROM SURVEY_Base_AnswerValue WHERE fk_SURVEY_Base_Answer_id = @id;
DELETE FROM SURVEY_Base_Text_Lang WHERE Kind = 'A' AND fk_id = @id;
DELETE FROM SURVEY_Base_Answer WHERE SURVEY_Base_Answer_id = @id;
