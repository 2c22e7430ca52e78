-- udsp_PROD_Delete_Product_Accessories(@PROD_base_Product_Accessories_id, @fk_Contact_Id_Modified)
-- (034 Model_PROD_base_Product_Accessories._Delete): marks the product's accessory deleted (hide 1).
UPDATE PROD_base_Product_Accessories SET hide = 1, date_Modified = GETDATE(), fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_base_Product_Accessories_id = @PROD_base_Product_Accessories_id;
