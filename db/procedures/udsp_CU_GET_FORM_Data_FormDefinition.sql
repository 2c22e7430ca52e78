-- udsp_CU_GET_FORM_Data_FormDefinition(@FormDefinitionId, @fk_language_id): 001 FormManagement: the login forms (all
-- when @FormDefinitionId is NULL, else that one) with their name and messages in the language, else the default one.
SELECT fd.form_data_formdefinition_id, fd.fk_form_data_Form_id, fd.password_length_int, fd.password_length_max,
       fd.password_history_check, fd.password_expire, fd.password_incl_character, fd.password_incl_number,
       fd.password_incl_specialcharacter, fd.password_incl_upperlowercase, fd.password_failed_try, fd.password_expire_notify,
       l.FormName, l.ErrorMessage, l.AccountLockMessage, l.PasswordExpiredMessage
FROM FORM_Data_FormDefinition fd
LEFT JOIN FORM_Data_FormDefinition_Lang l ON l.FORM_Data_FormDefinition_Lang_ID = (
    SELECT l2.FORM_Data_FormDefinition_Lang_ID FROM FORM_Data_FormDefinition_Lang l2
    WHERE l2.fk_form_data_formdefinition_id = fd.form_data_formdefinition_id
    ORDER BY CASE WHEN l2.fk_language_id = @fk_language_id THEN 0 WHEN l2.fk_language_id = udfnc_DefaultLanguage() THEN 1 ELSE 2 END LIMIT 1)
WHERE @FormDefinitionId IS NULL OR fd.form_data_formdefinition_id = @FormDefinitionId
ORDER BY fd.form_data_formdefinition_id;
