-- udsp_PROD_Update_Product_Download(@PROD_base_Product_Download_id, @fk_PROD_base_Product_id, @fk_PROD_base_download_id, @hide, @fk_Contact_Id_Modified)
-- (034 Model_PROD_base_Product_Download._Update)
UPDATE PROD_base_Product_Download SET fk_PROD_base_Product_id = @fk_PROD_base_Product_id,
    fk_PROD_base_download_id = @fk_PROD_base_download_id, hide = COALESCE(@hide, 0), date_Modified = GETDATE(),
    fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_base_Product_Download_id = @PROD_base_Product_Download_id;
