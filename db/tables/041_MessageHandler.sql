-- 041 Renmenex.MessageHandler: the archive of sent mails, names as the code spells them.
-- FORM_SENT_MESSAGES: written by FORM_SAVE_SENT_MESSAGE (SendMessage.Send with SmtpIsSavedToDB, Message.Save),
-- read by Message.Load and Messages.Search/Subjects (007's message overview). status: 3 new/unread, 5 opened,
-- 9 deleted; fk_mailformat_id: 1 HTML, 2 text, 4 multipart, 0 none set.
CREATE TABLE IF NOT EXISTS FORM_SENT_MESSAGES (
    email_id INTEGER PRIMARY KEY AUTOINCREMENT,
    sender NVARCHAR(128),
    recipient NVARCHAR(128),
    subject NVARCHAR(256),
    body NTEXT,
    form NVARCHAR(100),
    ip NCHAR(30),
    status SMALLINT NOT NULL DEFAULT 3,
    language NVARCHAR(10),
    fk_language_id INT,
    fk_contact_id INT,
    fk_obj_id INT,
    fk_mailformat_id SMALLINT,
    FormURL NVARCHAR(256),
    RedirectURL NVARCHAR(256),
    AttachementPath NVARCHAR(4000),
    owner NVARCHAR(100),
    created DATETIME,
    modified DATETIME
);
