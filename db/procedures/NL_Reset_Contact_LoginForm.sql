-- NL_Reset_Contact_LoginForm(@ContactId, @FormId, @Password): 005 UtilCommon.ResetContactLoginForm (001
-- SecureAreaLoginCuForm): unlocks the contact's login through the form, its failed logins start again at 0.
UPDATE NL_CONTACT_LOGINFORM SET unsuccessful_logins = 0 WHERE fk_contact_id = @ContactId AND fk_form_id = @FormId;
