-- udsp_PROD_Select_Product_Accessories(@PROD_base_Product_Accessories_id, @fk_language_id)
-- (034 Model_PROD_base_Product_Accessories._Read): one accessory of a product, with its number, name and category
-- in @fk_language_id.
SELECT pa.PROD_base_Product_Accessories_id, pa.fk_PROD_base_Product_id, pa.fk_PROD_base_Product_id_Accessories, pa.fk_PROD_base_Category_id,
    pa.position, pa.active, an.product_name AS accessories_name, a.product_nr AS accessories_nr, cn.categoryName,
    pa.date_Created, pa.date_Modified, pa.fk_Contact_Id_Created, pa.fk_Contact_Id_Modified, pa.hide
FROM PROD_base_Product_Accessories pa
JOIN PROD_base_Product a ON a.PROD_base_Product_id = pa.fk_PROD_base_Product_id_Accessories AND a.hide = 0
LEFT JOIN PROD_base_Product_Name an ON an.fk_PROD_base_Product_id = a.PROD_base_Product_id AND an.fk_language_id = @fk_language_id
LEFT JOIN PROD_base_Category_Name cn ON cn.fk_PROD_base_Category_id = pa.fk_PROD_base_Category_id AND cn.fk_language_id = @fk_language_id
WHERE pa.hide = 0 AND pa.PROD_base_Product_Accessories_id = @PROD_base_Product_Accessories_id;
