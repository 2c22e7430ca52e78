-- udsp_CU_Insert_CONT_Data_ContactLogin(@fk_CONT_Data_ContactData_id, @fk_CONT_Base_FormDefinition_id, @Username, @Password, @Password_Alternative, @fk_CONT_Code_ActiveState_id, @LoginDisable):
-- 001 SecureAreaLogin: a contact's new login to a login form (the password encrypted by the caller).
INSERT INTO CONT_Data_ContactLogin (fk_CONT_Data_Contact_id, fk_FORM_Base_FormDefinition_id, Username, Password,
    Password_Alternative, fk_CONT_Code_ActiveState_id, Hide, Date_Created, Date_PasswordChange)
VALUES (@fk_CONT_Data_ContactData_id, @fk_CONT_Base_FormDefinition_id, @Username, @Password, @Password_Alternative,
    @fk_CONT_Code_ActiveState_id, @LoginDisable, GETDATE(), GETDATE());
INSERT INTO CONT_Data_ContactLogin_PasswordHistory (fk_CONT_Data_ContactLogin_id, Password, Date_Created)
SELECT last_insert_rowid(), @Password, GETDATE() WHERE IFNULL(@Password, '') <> '';
