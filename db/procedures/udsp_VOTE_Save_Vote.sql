-- udsp_VOTE_Save_Vote(@pageId, @contactId, @questionObjId, @answerId, @value): 018 Vote.SaveVotes, one call a question:
-- the contact's vote on that question of the page, replacing the one cast before.
DELETE FROM VOTE_Data_Vote WHERE fk_obj_id_page = @pageId AND fk_nl_contact_id = @contactId AND fk_obj_id_question = @questionObjId;
INSERT INTO VOTE_Data_Vote (fk_obj_id_page, fk_nl_contact_id, fk_obj_id_question, fk_obj_id_answer, answerValue, last_update)
VALUES (@pageId, @contactId, @questionObjId, IFNULL(@answerId, 0), @value, datetime('now', 'localtime'));
