-- udsp_SURVEY_DeleteAnswerValue(@id, @userId): deletes a value of an answer. (031/022 survey editor)
DELETE FROM SURVEY_Base_Text_Lang WHERE Kind = 'V' AND fk_id = @id;
DELETE FROM SURVEY_Base_AnswerValue WHERE SURVEY_Base_AnswerValue_id = @id;
