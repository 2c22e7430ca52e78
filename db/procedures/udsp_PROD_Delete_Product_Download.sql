-- udsp_PROD_Delete_Product_Download(@PROD_base_Product_Download_id, @fk_Contact_Id_Modified)
-- (034 Model_PROD_base_Product_Download._Delete): the link of the download to the product marked deleted (hide 1).
UPDATE PROD_base_Product_Download SET hide = 1, date_Modified = GETDATE(), fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_base_Product_Download_id = @PROD_base_Product_Download_id;
