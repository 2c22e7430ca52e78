-- udsp_CONT_SecurePages_Login(@Email, @password, @alternativepWord, @IP, @FormDefId): 048 DataService.Login: the
-- active login of the form with that username, unless disabled (Hide: SecureAreaLogin's "login disabled"), and the
-- (encrypted) password, or the plain alternative password;
-- a success clears the failed count, a failure counts one up (what the password rule's FailedAllow locks on).
-- LoginContactId (the contact, or 0), LoginSuccess ('True'/'False'), UserEmail (the contact's e-mail address).
DECLARE @loginId INT;
SELECT @loginId = IFNULL(MAX(CONT_Data_ContactLogin_id), 0) FROM CONT_Data_ContactLogin
WHERE (Username = @Email OR Email_Alternative = @Email) AND fk_FORM_Base_FormDefinition_id = @FormDefId AND fk_CONT_Code_ActiveState_id = 1
    AND IFNULL(Hide, 0) = 0;
DECLARE @ok INT;
SELECT @ok = COUNT(*) FROM CONT_Data_ContactLogin WHERE CONT_Data_ContactLogin_id = @loginId
    AND (Password = @password OR (IFNULL(Password_Alternative, '') <> '' AND Password_Alternative = @alternativepWord));
UPDATE CONT_Data_ContactLogin SET LoginFailed_Count = 0, LoginSuccess_LastDate = GETDATE()
WHERE CONT_Data_ContactLogin_id = @loginId AND @ok > 0;
UPDATE CONT_Data_ContactLogin SET LoginFailed_Count = IFNULL(LoginFailed_Count, 0) + 1, LoginFailed_LastDate = GETDATE()
WHERE CONT_Data_ContactLogin_id = @loginId AND @ok = 0;
SELECT CASE WHEN @ok > 0 THEN l.fk_CONT_Data_Contact_id ELSE 0 END AS LoginContactId,
       CASE WHEN @ok > 0 THEN 'True' ELSE 'False' END AS LoginSuccess,
       IFNULL(c.email, IFNULL(l.Username, @Email)) AS UserEmail
FROM (SELECT @Email AS e) x
LEFT JOIN CONT_Data_ContactLogin l ON l.CONT_Data_ContactLogin_id = @loginId
LEFT JOIN NL_CONTACT c ON c.contact_id = l.fk_CONT_Data_Contact_id;
