-- udsp_CU_Delete_FORM_Data_FormDefinition(@FormDefinitionId): 001 FormManagement: a login form, its texts and the
-- password rule that the public login (048) reads for it.
DELETE FROM FORM_Base_PasswordRule_Lang WHERE fk_FORM_Base_PasswordRule_id IN
    (SELECT FORM_Base_PasswordRule_id FROM FORM_Base_PasswordRule WHERE fk_FORM_Base_FormDefinition_id = @FormDefinitionId);
DELETE FROM FORM_Base_PasswordRule WHERE fk_FORM_Base_FormDefinition_id = @FormDefinitionId;
DELETE FROM FORM_Data_FormDefinition_Lang WHERE fk_form_data_formdefinition_id = @FormDefinitionId;
DELETE FROM FORM_Data_FormDefinition WHERE form_data_formdefinition_id = @FormDefinitionId;
