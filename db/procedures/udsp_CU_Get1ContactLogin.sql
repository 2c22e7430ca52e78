-- udsp_CU_Get1ContactLogin(@ContactLoginId): 001 SecureAreaLogin: one login to edit (LoginDisable is its Hide flag).
SELECT CONT_Data_ContactLogin_id, Username, Password, Password_Alternative, IFNULL(Hide, 0) AS LoginDisable,
       fk_FORM_Base_FormDefinition_id, fk_CONT_Code_ActiveState_id AS fk_CONT_Code_ContactLoginActivationStatus_id
FROM CONT_Data_ContactLogin WHERE CONT_Data_ContactLogin_id = @ContactLoginId;
