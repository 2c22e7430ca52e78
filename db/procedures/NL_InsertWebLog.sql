-- NL_InsertWebLog(@contact_id, @language_id, @ip, @browser, @version, @os, @passed, @email, @pw, @userAgent) (036
-- Contact.WriteWebLog, the public forms' logins): one row per login attempt.
INSERT INTO NL_WEBLOG (fk_contact_id, fk_language_id, ip, browser, version, os, passed, email, pw, userAgent)
VALUES (@contact_id, @language_id, @ip, @browser, @version, @os, @passed, @email, @pw, @userAgent);
