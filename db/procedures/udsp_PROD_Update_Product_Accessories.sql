-- udsp_PROD_Update_Product_Accessories(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_base_Product_Accessories_id OUTPUT, @fk_PROD_base_Product_id, @fk_PROD_base_Product_id_Accessories, @fk_PROD_base_Category_id, @position, @active)
-- (034 Model_PROD_base_Product_Accessories._Update): the accessory, its category and position.
UPDATE PROD_base_Product_Accessories SET fk_PROD_base_Product_id = @fk_PROD_base_Product_id,
    fk_PROD_base_Product_id_Accessories = @fk_PROD_base_Product_id_Accessories, fk_PROD_base_Category_id = COALESCE(@fk_PROD_base_Category_id, 0),
    position = COALESCE(@position, 0), active = COALESCE(@active, 1), date_Modified = GETDATE(), fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_base_Product_Accessories_id = @PROD_base_Product_Accessories_id;
SELECT @PROD_base_Product_Accessories_id AS [@PROD_base_Product_Accessories_id];
