-- udsp_PROD_Insert_Product(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_base_Product_id OUTPUT, @product_nr, @weight, @product_switch, @accessories_switch, @active, @PROD_base_Product_Name_id OUTPUT, @fk_language_id, @usage, @advantages, @description, @technicalDescription, @product_name)
-- (034 Model_PROD_base_Product._Create): a new product with its texts in @fk_language_id.
INSERT INTO PROD_base_Product (product_nr, weight, product_switch, accessories_switch, active, date_Created, date_Modified,
    fk_Contact_Id_Created, fk_Contact_Id_Modified, hide)
VALUES (@product_nr, COALESCE(@weight, 0), COALESCE(@product_switch, 0), COALESCE(@accessories_switch, 0), COALESCE(@active, 0),
    GETDATE(), GETDATE(), COALESCE(@fk_Contact_Id_Created, 0), COALESCE(@fk_Contact_Id_Modified, 0), 0);
SET @PROD_base_Product_id = SCOPE_IDENTITY();
INSERT INTO PROD_base_Product_Name (fk_PROD_base_Product_id, fk_language_id, product_name, usage, advantages, description, technicalDescription)
VALUES (@PROD_base_Product_id, @fk_language_id, @product_name, @usage, @advantages, @description, @technicalDescription);
SET @PROD_base_Product_Name_id = SCOPE_IDENTITY();
SELECT @PROD_base_Product_id AS [@PROD_base_Product_id], @PROD_base_Product_Name_id AS [@PROD_base_Product_Name_id];
