-- FORM_SAVE_SENT_MESSAGE (041 Message.Save, 17 parameters): @mail_id 0 archives a new mail (SendMessage.Send);
-- another @mail_id writes that loaded row back, as 007's overview does to set status 5 (opened) or 9 (deleted).
INSERT INTO FORM_SENT_MESSAGES (sender, recipient, subject, body, form, ip, status, language, fk_language_id,
    fk_contact_id, fk_obj_id, fk_mailformat_id, FormURL, RedirectURL, AttachementPath, owner, created, modified)
SELECT @sender, @recipient, @subject, @body, @form, @ip, @Status, @language, @language_id,
    @contact_id, @obj_id, @mailformat_id, @formurl, @redirecturl, @attachementpath, @owner,
    datetime('now', 'localtime'), datetime('now', 'localtime')
WHERE @mail_id = 0;
UPDATE FORM_SENT_MESSAGES SET sender = @sender, recipient = @recipient, subject = @subject, body = @body,
    form = @form, ip = @ip, status = @Status, language = @language, fk_language_id = @language_id,
    fk_contact_id = @contact_id, fk_obj_id = @obj_id, fk_mailformat_id = @mailformat_id, FormURL = @formurl,
    RedirectURL = @redirecturl, AttachementPath = @attachementpath, owner = @owner,
    modified = datetime('now', 'localtime')
WHERE email_id = @mail_id AND @mail_id <> 0;
