-- udsp_PROD_Update_Product_Category(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_base_Product_Category_id OUTPUT, @fk_PROD_base_Product_id, @fk_PROD_base_Category_id, @product_accessories_switch, @active)
-- (034 Model_PROD_base_Product_Category._Update)
UPDATE PROD_base_Product_Category SET fk_PROD_base_Product_id = @fk_PROD_base_Product_id, fk_PROD_base_Category_id = @fk_PROD_base_Category_id,
    product_accessories_switch = COALESCE(@product_accessories_switch, 1), active = COALESCE(@active, 1), date_Modified = GETDATE(),
    fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0), hide = COALESCE(@hide, 0)
WHERE PROD_base_Product_Category_id = @PROD_base_Product_Category_id;
