-- udsp_PROD_Select_Product(@PROD_base_Product_id, @fk_language_id, @inProduct_ID, @inLanguage_ID)
-- (034 Model_PROD_base_Product._Read; 004 ProductDataPool.GetProduct names them @inProduct_ID, @inLanguage_ID): a
-- product that is not deleted, with its texts in the language (empty when that language has none).
SELECT p.PROD_base_Product_id, p.product_nr, p.weight, p.product_switch, p.accessories_switch, p.active,
    n.PROD_base_Product_Name_id, n.product_name, n.usage, n.advantages, n.description, n.technicalDescription,
    p.fk_PROD_code_product_type_id, p.product_unit, p.fk_PROD_Base_ProductVariant_Type_id, p.fk_PROD_Base_Product_id_MainProduct_byVariant,
    n.ShortDescription, n.product_packaging, n.product_design_type, n.AvailabilityName,
    p.date_Created, p.date_Modified, p.fk_Contact_Id_Created, p.fk_Contact_Id_Modified, p.hide
FROM PROD_base_Product p
LEFT JOIN PROD_base_Product_Name n ON n.fk_PROD_base_Product_id = p.PROD_base_Product_id AND n.fk_language_id = COALESCE(@fk_language_id, @inLanguage_ID)
WHERE p.hide = 0 AND p.PROD_base_Product_id = COALESCE(@PROD_base_Product_id, @inProduct_ID);
