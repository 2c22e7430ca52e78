-- NL_Save_Contact_LoginForm(@Email, @UserName, @FormId, @LoginSuccessful, @IsLockForm OUTPUT)
-- 047 CUSessionState.CheckLockLogin, after each login through login form @FormId: a failed login counts one up,
-- a successful one clears the count and notes the login; @IsLockForm is 1 once the count reaches the form's
-- MaxNumberUnsuccessfullyLogin (0: never), and then a right password no longer clears it.
INSERT OR IGNORE INTO NL_CONTACT_LOGINFORM (fk_contact_id, fk_form_id)
    SELECT contact_id, @FormId FROM NL_CONTACT
    WHERE IFNULL(@FormId, 0) > 0 AND fk_contactstatus_id < 9
        AND ((IFNULL(@UserName, '') <> '' AND username = @UserName COLLATE NOCASE) OR (IFNULL(@Email, '') <> '' AND email = @Email));
UPDATE NL_CONTACT_LOGINFORM SET
    unsuccessful_logins = CASE WHEN @LoginSuccessful = 1
            AND NOT (IFNULL((SELECT MaxNumberUnsuccessfullyLogin FROM NL_FORM WHERE form_id = @FormId), 0) > 0
                     AND unsuccessful_logins >= (SELECT MaxNumberUnsuccessfullyLogin FROM NL_FORM WHERE form_id = @FormId))
        THEN 0 ELSE unsuccessful_logins + CASE WHEN @LoginSuccessful = 1 THEN 0 ELSE 1 END END,
    last_login = CASE WHEN @LoginSuccessful = 1 THEN datetime('now', 'localtime') ELSE last_login END,
    last_attempt = datetime('now', 'localtime')
WHERE fk_form_id = @FormId AND fk_contact_id IN (SELECT contact_id FROM NL_CONTACT WHERE fk_contactstatus_id < 9
        AND ((IFNULL(@UserName, '') <> '' AND username = @UserName COLLATE NOCASE) OR (IFNULL(@Email, '') <> '' AND email = @Email)));
SELECT CASE WHEN EXISTS (SELECT 1 FROM NL_CONTACT_LOGINFORM l INNER JOIN NL_FORM f ON f.form_id = l.fk_form_id
        INNER JOIN NL_CONTACT c ON c.contact_id = l.fk_contact_id
        WHERE l.fk_form_id = @FormId AND IFNULL(f.MaxNumberUnsuccessfullyLogin, 0) > 0
            AND l.unsuccessful_logins >= f.MaxNumberUnsuccessfullyLogin AND c.fk_contactstatus_id < 9
            AND ((IFNULL(@UserName, '') <> '' AND c.username = @UserName COLLATE NOCASE) OR (IFNULL(@Email, '') <> '' AND c.email = @Email)))
    THEN 1 ELSE 0 END AS [@IsLockForm];
