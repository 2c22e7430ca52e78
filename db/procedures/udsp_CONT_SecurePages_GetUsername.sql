-- udsp_CONT_SecurePages_GetUsername(@ContactId, @FormDefId, @ContactCode): 048 DataService.Getusername: the
-- username of the contact's login to the form, when @ContactCode is the contact's code.
SELECT l.Username FROM CONT_Data_ContactLogin l JOIN NL_CONTACT c ON c.contact_id = l.fk_CONT_Data_Contact_id
WHERE l.fk_CONT_Data_Contact_id = @ContactId AND l.fk_FORM_Base_FormDefinition_id = @FormDefId AND c.code = @ContactCode
  AND l.fk_CONT_Code_ActiveState_id = 1;
