-- udsp_PROD_Delete_Product_Image(@PROD_base_Product_Image_id, @fk_Contact_Id_Modified)
-- (034 Model_PROD_base_Product_Image._Delete): marks the image deleted (hide 1).
UPDATE PROD_base_Product_Image SET hide = 1, date_Modified = GETDATE(), fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_base_Product_Image_id = @PROD_base_Product_Image_id;
