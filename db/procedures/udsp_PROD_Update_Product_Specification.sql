-- udsp_PROD_Update_Product_Specification(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_base_Product_Specification_id OUTPUT, @fk_PROD_base_Product_id, @fk_PROD_code_Specification_id, @position, @active)
-- (034 Model_PROD_base_Product_Specification._Update): the value and position of a product's specification.
UPDATE PROD_base_Product_Specification SET fk_PROD_base_Product_id = @fk_PROD_base_Product_id,
    fk_PROD_code_Specification_id = @fk_PROD_code_Specification_id, position = COALESCE(@position, 0), active = COALESCE(@active, 1),
    date_Modified = GETDATE(), fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_base_Product_Specification_id = @PROD_base_Product_Specification_id;
SELECT @PROD_base_Product_Specification_id AS [@PROD_base_Product_Specification_id];
