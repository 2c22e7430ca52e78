-- udsp_PROD_Update_Product_Certificate(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_base_Product_Certificate_id OUTPUT, @fk_PROD_base_Product_id, @fk_PROD_code_Certificate_id, @position, @active)
-- (034 Model_PROD_base_Product_Certificate._Update): the certificate and position of a product's certificate.
UPDATE PROD_base_Product_Certificate SET fk_PROD_base_Product_id = @fk_PROD_base_Product_id, fk_PROD_code_Certificate_id = @fk_PROD_code_Certificate_id,
    position = COALESCE(@position, 0), active = COALESCE(@active, 1), date_Modified = GETDATE(), fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_base_Product_Certificate_id = @PROD_base_Product_Certificate_id;
SELECT @PROD_base_Product_Certificate_id AS [@PROD_base_Product_Certificate_id];
