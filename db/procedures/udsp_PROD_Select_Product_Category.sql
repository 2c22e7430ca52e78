-- udsp_PROD_Select_Product_Category(@PROD_base_Product_Category_id, @fk_language_id)
-- (034 Model_PROD_base_Product_Category._Read): the link of a product to a category, when not deleted.
SELECT PROD_base_Product_Category_id, fk_PROD_base_Product_id, fk_PROD_base_Category_id, product_accessories_switch, active,
    date_Created, date_Modified, fk_Contact_Id_Created, fk_Contact_Id_Modified, hide
FROM PROD_base_Product_Category WHERE PROD_base_Product_Category_id = @PROD_base_Product_Category_id AND hide = 0;
