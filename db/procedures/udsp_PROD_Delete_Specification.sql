-- udsp_PROD_Delete_Specification(@PROD_code_Specification_id, @fk_Contact_Id_Modified)
-- (034 Model_PROD_code_Specification._Delete): marks the row deleted (hide 1).
UPDATE PROD_code_Specification SET hide = 1, date_Modified = GETDATE(), fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_code_Specification_id = @PROD_code_Specification_id;
