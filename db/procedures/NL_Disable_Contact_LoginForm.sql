-- NL_Disable_Contact_LoginForm(@ContactId, @FormId, @Password): 001 SecureAreaLoginCuForm: locks the contact's login
-- through the form as its failed logins would (the count at the form's MaxNumberUnsuccessfullyLogin).
UPDATE NL_CONTACT_LOGINFORM SET unsuccessful_logins = MAX(unsuccessful_logins,
        IFNULL((SELECT MaxNumberUnsuccessfullyLogin FROM NL_FORM WHERE form_id = @FormId), 0))
WHERE fk_contact_id = @ContactId AND fk_form_id = @FormId;
