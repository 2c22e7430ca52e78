-- udsp_PROD_Delete_Product_Certificate(@PROD_base_Product_Certificate_id, @fk_Contact_Id_Modified)
-- (034 Model_PROD_base_Product_Certificate._Delete): marks the product's certificate deleted (hide 1).
UPDATE PROD_base_Product_Certificate SET hide = 1, date_Modified = GETDATE(), fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_base_Product_Certificate_id = @PROD_base_Product_Certificate_id;
