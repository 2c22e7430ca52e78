-- 018 Voting: the votes cast on a page's questions (written by udsp_VOTE_Save_Vote, read by 039's ContactVotingEditor).
CREATE TABLE IF NOT EXISTS VOTE_Data_Vote (
    VOTE_Data_Vote_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_obj_id_page INT NOT NULL,
    fk_nl_contact_id INT NOT NULL,
    fk_obj_id_question INT NOT NULL,
    fk_obj_id_answer INT NOT NULL DEFAULT 0,
    answerValue NVARCHAR(4000),
    last_update DATETIME DEFAULT CURRENT_TIMESTAMP
);
