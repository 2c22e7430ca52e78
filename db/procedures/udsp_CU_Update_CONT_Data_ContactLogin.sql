-- udsp_CU_Update_CONT_Data_ContactLogin(@CONT_Data_ContactLogin_id, @fk_CONT_Data_ContactData_id, @fk_CONT_Base_FormDefinition_id, @Username, @Password, @Password_Alternative, @fk_CONT_Code_ActiveState_id, @LoginDisable, @IsUpdatePass):
-- 001 SecureAreaLogin: the change of a login; the password only when a new one was typed (@IsUpdatePass).
UPDATE CONT_Data_ContactLogin SET fk_FORM_Base_FormDefinition_id = @fk_CONT_Base_FormDefinition_id, Username = @Username,
    Password_Alternative = @Password_Alternative, fk_CONT_Code_ActiveState_id = @fk_CONT_Code_ActiveState_id,
    Hide = @LoginDisable, Date_Modified = GETDATE()
WHERE CONT_Data_ContactLogin_id = @CONT_Data_ContactLogin_id;
UPDATE CONT_Data_ContactLogin SET Password = @Password, Date_PasswordChange = GETDATE(), LoginFailed_Count = 0
WHERE CONT_Data_ContactLogin_id = @CONT_Data_ContactLogin_id AND @IsUpdatePass = 1;
INSERT INTO CONT_Data_ContactLogin_PasswordHistory (fk_CONT_Data_ContactLogin_id, Password, Date_Created)
SELECT @CONT_Data_ContactLogin_id, @Password, GETDATE() WHERE @IsUpdatePass = 1;
