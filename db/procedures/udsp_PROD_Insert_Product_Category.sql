-- udsp_PROD_Insert_Product_Category(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_base_Product_Category_id OUTPUT, @fk_PROD_base_Product_id, @fk_PROD_base_Category_id, @product_accessories_switch, @active)
-- (034 Model_PROD_base_Product_Category._Create): links the product to a category (product_accessories_switch 1: a
-- product category, 2: an accessory category).
INSERT INTO PROD_base_Product_Category (fk_PROD_base_Product_id, fk_PROD_base_Category_id, product_accessories_switch, active,
    date_Created, date_Modified, fk_Contact_Id_Created, fk_Contact_Id_Modified, hide)
VALUES (@fk_PROD_base_Product_id, @fk_PROD_base_Category_id, COALESCE(@product_accessories_switch, 1), COALESCE(@active, 1),
    GETDATE(), GETDATE(), COALESCE(@fk_Contact_Id_Created, 0), COALESCE(@fk_Contact_Id_Modified, 0), 0);
SELECT SCOPE_IDENTITY() AS [@PROD_base_Product_Category_id];
