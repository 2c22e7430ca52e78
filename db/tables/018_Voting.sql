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
-- SettingHelper.GetSetting("VOTE", key): the Vote service's settings (AllowHost: the referrer hosts it answers), rows with hide = 0.
CREATE TABLE IF NOT EXISTS VOTE_Code_GeneralSettings (
    VOTE_Code_GeneralSettings_id INTEGER PRIMARY KEY AUTOINCREMENT,
    Setting_Key NVARCHAR(100) NOT NULL,
    Setting_Value NVARCHAR(4000),
    hide BIT NOT NULL DEFAULT 0
);
