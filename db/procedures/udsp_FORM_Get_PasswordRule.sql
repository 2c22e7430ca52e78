-- udsp_FORM_Get_PasswordRule(@FormId, @UserName, @LanguageId): 048 DataService.GetPasswordRule (Model.PasswordRule
-- by column name): the form's rule with its messages in the language, and for the user's login of the form its
-- failed logins, last password change, the days left until the password expires (ExpireDays 0: never) and the
-- last HistoryCheck passwords (concatenated). No row when the form has no rule.
SELECT r.FORM_Base_PasswordRule_id AS Id, r.fk_FORM_Base_FormDefinition_id AS FormId, r.Length, r.MaxLength, r.HistoryCheck,
    r.ExpireDays, r.Char, r.Number, r.SpecialChar, r.UpperLowerCase, r.FailedAllow, r.PasswordAboutToExpired,
    t.Message, t.LockMessage, t.ExpireMessage,
    IFNULL(l.LoginFailed_Count, 0) AS FailedCount, l.Date_PasswordChange AS LastChange,
    CASE WHEN r.ExpireDays > 0 THEN r.ExpireDays - CAST(julianday(GETDATE()) - julianday(IFNULL(l.Date_PasswordChange, GETDATE())) AS INT)
         ELSE 2147483647 END AS PasswordExpiredInDays,
    (SELECT group_concat(h.Password, ';') FROM CONT_Data_ContactLogin_PasswordHistory h
        WHERE h.fk_CONT_Data_ContactLogin_id = l.CONT_Data_ContactLogin_id
          AND (SELECT COUNT(*) FROM CONT_Data_ContactLogin_PasswordHistory n WHERE n.fk_CONT_Data_ContactLogin_id = h.fk_CONT_Data_ContactLogin_id
               AND n.CONT_Data_ContactLogin_PasswordHistory_id > h.CONT_Data_ContactLogin_PasswordHistory_id) < r.HistoryCheck) AS HistoryPasswords
FROM FORM_Base_PasswordRule r
LEFT JOIN FORM_Base_PasswordRule_Lang t ON t.fk_FORM_Base_PasswordRule_id = r.FORM_Base_PasswordRule_id AND t.fk_CORE_Code_Language_id = @LanguageId
LEFT JOIN CONT_Data_ContactLogin l ON l.Username = @UserName AND l.fk_FORM_Base_FormDefinition_id = r.fk_FORM_Base_FormDefinition_id
    AND IFNULL(l.fk_CONT_Code_ActiveState_id, 0) <> 99
WHERE r.fk_FORM_Base_FormDefinition_id = @FormId
LIMIT 1;
