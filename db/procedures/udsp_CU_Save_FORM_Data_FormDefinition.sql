-- udsp_CU_Save_FORM_Data_FormDefinition(@FormDefinitionId, @fk_form_data_Form_id, @password_length_int, @password_length_max, @password_history_check, @password_expire, @password_incl_character, @password_incl_number, @password_incl_specialcharacter, @password_incl_upperlowercase, @password_failed_try, @password_expire_notify, @FormName, @fk_language_id, @ErrorMessage, @AccountLockMessage, @PasswordExpiredMessage):
-- 001 FormManagement: a new login form (@FormDefinitionId -1) or the change of one, its name and messages in the language.
INSERT INTO FORM_Data_FormDefinition (fk_form_data_Form_id) SELECT @fk_form_data_Form_id WHERE CAST(@FormDefinitionId AS INT) = -1;
DECLARE @id INT;
SET @id = CASE WHEN CAST(@FormDefinitionId AS INT) = -1 THEN last_insert_rowid() ELSE CAST(@FormDefinitionId AS INT) END;
UPDATE FORM_Data_FormDefinition SET fk_form_data_Form_id = @fk_form_data_Form_id,
    password_length_int = NULLIF(@password_length_int, ''), password_length_max = NULLIF(@password_length_max, ''),
    password_history_check = NULLIF(@password_history_check, ''), password_expire = NULLIF(@password_expire, ''),
    password_incl_character = @password_incl_character, password_incl_number = @password_incl_number,
    password_incl_specialcharacter = @password_incl_specialcharacter, password_incl_upperlowercase = @password_incl_upperlowercase,
    password_failed_try = NULLIF(@password_failed_try, ''), password_expire_notify = NULLIF(@password_expire_notify, '')
WHERE form_data_formdefinition_id = @id;
UPDATE FORM_Data_FormDefinition_Lang SET FormName = @FormName, ErrorMessage = @ErrorMessage, AccountLockMessage = @AccountLockMessage,
    PasswordExpiredMessage = @PasswordExpiredMessage
WHERE fk_form_data_formdefinition_id = @id AND fk_language_id = @fk_language_id;
INSERT INTO FORM_Data_FormDefinition_Lang (fk_form_data_formdefinition_id, fk_language_id, FormName, ErrorMessage, AccountLockMessage, PasswordExpiredMessage)
SELECT @id, @fk_language_id, @FormName, @ErrorMessage, @AccountLockMessage, @PasswordExpiredMessage
WHERE EXISTS (SELECT 1 FROM FORM_Data_FormDefinition WHERE form_data_formdefinition_id = @id)
  AND NOT EXISTS (SELECT 1 FROM FORM_Data_FormDefinition_Lang WHERE fk_form_data_formdefinition_id = @id AND fk_language_id = @fk_language_id);
-- the same rule as the public secure pages login (048) reads it: FORM_Base_PasswordRule of the form, its messages
UPDATE FORM_Base_PasswordRule SET Length = IFNULL(NULLIF(@password_length_int, ''), 0), MaxLength = IFNULL(NULLIF(@password_length_max, ''), 0),
    HistoryCheck = IFNULL(NULLIF(@password_history_check, ''), 0), ExpireDays = IFNULL(NULLIF(@password_expire, ''), 0),
    PasswordAboutToExpired = IFNULL(NULLIF(@password_expire_notify, ''), 0), FailedAllow = IFNULL(NULLIF(@password_failed_try, ''), 0),
    Char = @password_incl_character, Number = @password_incl_number, SpecialChar = @password_incl_specialcharacter,
    UpperLowerCase = @password_incl_upperlowercase
WHERE fk_FORM_Base_FormDefinition_id = @id;
INSERT INTO FORM_Base_PasswordRule (fk_FORM_Base_FormDefinition_id, Length, MaxLength, HistoryCheck, ExpireDays,
    PasswordAboutToExpired, FailedAllow, Char, Number, SpecialChar, UpperLowerCase)
SELECT @id, IFNULL(NULLIF(@password_length_int, ''), 0), IFNULL(NULLIF(@password_length_max, ''), 0),
    IFNULL(NULLIF(@password_history_check, ''), 0), IFNULL(NULLIF(@password_expire, ''), 0),
    IFNULL(NULLIF(@password_expire_notify, ''), 0), IFNULL(NULLIF(@password_failed_try, ''), 0),
    @password_incl_character, @password_incl_number, @password_incl_specialcharacter, @password_incl_upperlowercase
WHERE EXISTS (SELECT 1 FROM FORM_Data_FormDefinition WHERE form_data_formdefinition_id = @id)
  AND NOT EXISTS (SELECT 1 FROM FORM_Base_PasswordRule WHERE fk_FORM_Base_FormDefinition_id = @id);
DECLARE @rule INT;
SELECT @rule = FORM_Base_PasswordRule_id FROM FORM_Base_PasswordRule WHERE fk_FORM_Base_FormDefinition_id = @id;
DELETE FROM FORM_Base_PasswordRule_Lang WHERE fk_FORM_Base_PasswordRule_id = @rule AND fk_CORE_Code_Language_id = @fk_language_id;
INSERT INTO FORM_Base_PasswordRule_Lang (fk_FORM_Base_PasswordRule_id, fk_CORE_Code_Language_id, Message, LockMessage, ExpireMessage)
SELECT @rule, @fk_language_id, @ErrorMessage, @AccountLockMessage, @PasswordExpiredMessage WHERE @rule IS NOT NULL;
