-- udsp_VOTE_Load_ContactVotes(@pageId): the votes contacts cast on a voting page (one row a question answered), newest first, for ContactVotingEditor.
SELECT c.contact_id, c.firstname, c.surname, c.email,
       COALESCE(NULLIF(v.answerValue, ''), a.caption, '') AS vote, v.last_update
FROM VOTE_Data_Vote v
JOIN NL_CONTACT c ON c.contact_id = v.fk_nl_contact_id
LEFT JOIN OBJ a ON a.obj_id = v.fk_obj_id_answer
WHERE v.fk_obj_id_page = @pageId
ORDER BY v.last_update DESC;
