-- udsp_CONT_SecurePages_SavePassword(@Email, @Password, @HashCode): 048 DataService.SavePassword: the login whose
-- reset hash (not expired) that is gets the new (encrypted) password; the hash is used up. 1 saved, else 0.
DECLARE @loginId INT;
SELECT @loginId = IFNULL(MAX(CONT_Data_ContactLogin_id), 0) FROM CONT_Data_ContactLogin
WHERE Username = @Email AND Hash = @HashCode AND Date_Expire >= GETDATE() AND fk_CONT_Code_ActiveState_id = 1;
UPDATE CONT_Data_ContactLogin SET Password = @Password, Hash = NULL, Date_Expire = NULL, LoginFailed_Count = 0,
    Date_PasswordChange = GETDATE(), Date_Modified = GETDATE()
WHERE CONT_Data_ContactLogin_id = @loginId;
INSERT INTO CONT_Data_ContactLogin_PasswordHistory (fk_CONT_Data_ContactLogin_id, Password, Date_Created)
    SELECT @loginId, @Password, GETDATE() WHERE @loginId > 0;
SELECT CASE WHEN @loginId > 0 THEN 1 ELSE 0 END;
