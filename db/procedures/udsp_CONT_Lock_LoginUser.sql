-- udsp_CONT_Lock_LoginUser(@UserName, @FormId): 048 DataService.LockUser (the password rule's failed logins are
-- used up): the user's active login of that form is locked (2) until an administrator sets it active again.
UPDATE CONT_Data_ContactLogin SET fk_CONT_Code_ActiveState_id = 2, Date_Modified = GETDATE()
WHERE Username = @UserName AND fk_FORM_Base_FormDefinition_id = @FormId AND fk_CONT_Code_ActiveState_id = 1;
