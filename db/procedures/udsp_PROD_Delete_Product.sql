-- udsp_PROD_Delete_Product(@PROD_base_Product_id, @fk_Contact_Id_Modified)
-- (034 Model_PROD_base_Product._Delete): marks the product deleted (hide 1).
UPDATE PROD_base_Product SET hide = 1, date_Modified = GETDATE(), fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_base_Product_id = @PROD_base_Product_id;
