-- udsp_PROD_Delete_Specification_Type(@PROD_code_Specification_Type_id, @fk_Contact_Id_Modified)
-- (034 Model_PROD_code_Specification_Type._Delete): marks the row deleted (hide 1).
UPDATE PROD_code_Specification_Type SET hide = 1, date_Modified = GETDATE(), fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_code_Specification_Type_id = @PROD_code_Specification_Type_id;
