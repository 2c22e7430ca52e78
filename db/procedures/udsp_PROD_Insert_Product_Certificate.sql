-- udsp_PROD_Insert_Product_Certificate(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_base_Product_Certificate_id OUTPUT, @fk_PROD_base_Product_id, @fk_PROD_code_Certificate_id, @position, @active)
-- (034 Model_PROD_base_Product_Certificate._Create): gives the product a certificate at @position.
INSERT INTO PROD_base_Product_Certificate (fk_PROD_base_Product_id, fk_PROD_code_Certificate_id, position, active,
    date_Created, date_Modified, fk_Contact_Id_Created, fk_Contact_Id_Modified, hide)
VALUES (@fk_PROD_base_Product_id, @fk_PROD_code_Certificate_id, COALESCE(@position, 0), COALESCE(@active, 1),
    GETDATE(), GETDATE(), COALESCE(@fk_Contact_Id_Created, 0), COALESCE(@fk_Contact_Id_Modified, 0), 0);
SELECT SCOPE_IDENTITY() AS [@PROD_base_Product_Certificate_id];
