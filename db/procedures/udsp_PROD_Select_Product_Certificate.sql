-- udsp_PROD_Select_Product_Certificate(@PROD_base_Product_Certificate_id, @fk_language_id)
-- (034 Model_PROD_base_Product_Certificate._Read): one certificate of a product with its name and image in
-- @fk_language_id (the model passes no language: then language 0).
SELECT pc.PROD_base_Product_Certificate_id, pc.fk_PROD_base_Product_id, pc.fk_PROD_code_Certificate_id, pc.position, pc.active,
    n.certificateName, n.imageName, pc.date_Created, pc.date_Modified, pc.fk_Contact_Id_Created, pc.fk_Contact_Id_Modified, pc.hide
FROM PROD_base_Product_Certificate pc
JOIN PROD_code_Certificate c ON c.PROD_code_Certificate_id = pc.fk_PROD_code_Certificate_id
LEFT JOIN PROD_code_Certificate_Name n ON n.fk_PROD_code_Certificate_id = c.PROD_code_Certificate_id AND n.fk_language_id = COALESCE(@fk_language_id, 0)
WHERE pc.hide = 0 AND pc.PROD_base_Product_Certificate_id = @PROD_base_Product_Certificate_id;
