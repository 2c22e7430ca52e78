-- udsp_CONT_SecurePages_SavePassword_Direct(@ContactId, @Password, @FormId, @PasswordOld): 048
-- DataService.SavePasswordDirect: the contact's active login of the form, when its password is @PasswordOld, gets
-- @Password (both encrypted). 1 saved, else 0.
DECLARE @loginId INT;
SELECT @loginId = IFNULL(MAX(CONT_Data_ContactLogin_id), 0) FROM CONT_Data_ContactLogin
WHERE fk_CONT_Data_Contact_id = @ContactId AND fk_FORM_Base_FormDefinition_id = @FormId AND fk_CONT_Code_ActiveState_id = 1
  AND Password = @PasswordOld;
UPDATE CONT_Data_ContactLogin SET Password = @Password, Date_PasswordChange = GETDATE(), Date_Modified = GETDATE()
WHERE CONT_Data_ContactLogin_id = @loginId;
INSERT INTO CONT_Data_ContactLogin_PasswordHistory (fk_CONT_Data_ContactLogin_id, Password, Date_Created)
    SELECT @loginId, @Password, GETDATE() WHERE @loginId > 0;
SELECT CASE WHEN @loginId > 0 THEN 1 ELSE 0 END;
