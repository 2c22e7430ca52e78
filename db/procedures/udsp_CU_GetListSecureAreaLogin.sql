-- udsp_CU_GetListSecureAreaLogin(@ContactId, @fk_language_id): 001 SecureAreaLogin: the contact's logins (not the
-- deleted, state 99) with the login form's name in the language (else the default one) and their state.
SELECT l.CONT_Data_ContactLogin_id, l.Username, l.fk_FORM_Base_FormDefinition_id,
       (SELECT fl.FormName FROM FORM_Data_FormDefinition_Lang fl WHERE fl.fk_form_data_formdefinition_id = l.fk_FORM_Base_FormDefinition_id
        ORDER BY CASE WHEN fl.fk_language_id = @fk_language_id THEN 0 WHEN fl.fk_language_id = udfnc_DefaultLanguage() THEN 1 ELSE 2 END LIMIT 1) AS FormName,
       s.ActiveState, IFNULL(l.Hide, 0) AS LoginDisable
FROM CONT_Data_ContactLogin l LEFT JOIN CONT_Code_ActiveState s ON s.CONT_Code_ActiveState_id = l.fk_CONT_Code_ActiveState_id
WHERE l.fk_CONT_Data_Contact_id = @ContactId AND IFNULL(l.fk_CONT_Code_ActiveState_id, 0) <> 99
ORDER BY l.CONT_Data_ContactLogin_id;
