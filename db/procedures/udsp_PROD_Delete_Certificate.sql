-- udsp_PROD_Delete_Certificate(@PROD_code_Certificate_id, @fk_Contact_Id_Modified)
-- (034 Model_PROD_code_Certificate._Delete): marks the row deleted (hide 1).
UPDATE PROD_code_Certificate SET hide = 1, date_Modified = GETDATE(), fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_code_Certificate_id = @PROD_code_Certificate_id;
