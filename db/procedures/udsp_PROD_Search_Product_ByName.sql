-- udsp_PROD_Search_Product_ByName(@keyword, @fk_language_id)
-- (023 ActsProduct.searchProductByName): the products not deleted whose name in @fk_language_id contains @keyword.
SELECT p.PROD_base_Product_id, p.product_nr, n.product_name, n.description, p.active
FROM PROD_base_Product p
LEFT JOIN PROD_base_Product_Name n ON n.fk_PROD_base_Product_id = p.PROD_base_Product_id AND n.fk_language_id = @fk_language_id
WHERE p.hide = 0 AND n.product_name LIKE '%' || @keyword || '%'
ORDER BY n.product_name;
