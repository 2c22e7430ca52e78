-- udsp_CONT_SecurePages_UserExists(@Email, @FormDefId): 048 DataService.UserExists: how many logins (not deleted)
-- the form has under that username.
SELECT COUNT(*) FROM CONT_Data_ContactLogin
WHERE Username = @Email AND fk_FORM_Base_FormDefinition_id = @FormDefId AND IFNULL(fk_CONT_Code_ActiveState_id, 0) <> 99;
