-- udsp_PROD_Select_Product(@PROD_base_Product_id, @fk_language_id)
-- (034 Model_PROD_base_Product._Read): a product that is not deleted, with its texts in @fk_language_id (empty
-- when that language has none).
SELECT p.PROD_base_Product_id, p.product_nr, p.weight, p.product_switch, p.accessories_switch, p.active,
    n.PROD_base_Product_Name_id, n.product_name, n.usage, n.advantages, n.description, n.technicalDescription,
    p.date_Created, p.date_Modified, p.fk_Contact_Id_Created, p.fk_Contact_Id_Modified, p.hide
FROM PROD_base_Product p
LEFT JOIN PROD_base_Product_Name n ON n.fk_PROD_base_Product_id = p.PROD_base_Product_id AND n.fk_language_id = @fk_language_id
WHERE p.hide = 0 AND p.PROD_base_Product_id = @PROD_base_Product_id;
