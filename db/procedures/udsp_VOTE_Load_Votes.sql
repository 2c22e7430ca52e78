-- udsp_VOTE_Load_Votes(@pageId, @contactId): 018 Vote.LoadExistingVotes: the votes cast on page @pageId, in two
-- result sets: the contacts that voted (contact_id, firstname, surname), and their answers one row a question and
-- contact, grouped by question.
SELECT c.contact_id, c.firstname, c.surname
FROM NL_CONTACT c
WHERE c.contact_id IN (SELECT v.fk_nl_contact_id FROM VOTE_Data_Vote v WHERE v.fk_obj_id_page = @pageId)
ORDER BY c.surname, c.firstname, c.contact_id;
SELECT v.fk_obj_id_question, v.fk_obj_id_answer, IFNULL(v.answerValue, '') AS answerValue, v.fk_nl_contact_id
FROM VOTE_Data_Vote v
WHERE v.fk_obj_id_page = @pageId
ORDER BY v.fk_obj_id_question, v.fk_nl_contact_id;
