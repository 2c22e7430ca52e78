-- udsp_PROD_Insert_Product_Download(@PROD_base_Product_Download_id OUTPUT, @fk_PROD_base_Product_id, @fk_PROD_base_download_id, @hide, @fk_Contact_Id_Modified)
-- (034 Model_PROD_base_Product_Download._Create): the download linked to the product, last in its order.
INSERT INTO PROD_base_Product_Download (fk_PROD_base_Product_id, fk_PROD_base_download_id, position, active, date_Created,
    date_Modified, fk_Contact_Id_Created, fk_Contact_Id_Modified, hide)
VALUES (@fk_PROD_base_Product_id, @fk_PROD_base_download_id,
    (SELECT COALESCE(MAX(position), 0) + 1 FROM PROD_base_Product_Download WHERE fk_PROD_base_Product_id = @fk_PROD_base_Product_id AND hide = 0),
    1, GETDATE(), GETDATE(), COALESCE(@fk_Contact_Id_Modified, 0), COALESCE(@fk_Contact_Id_Modified, 0), COALESCE(@hide, 0));
SELECT SCOPE_IDENTITY() AS [@PROD_base_Product_Download_id];
