-- udsp_PROD_Search_Product_ByNr(@keyword, @fk_language_id)
-- (023 ActsProduct.searchProductByNr): the products not deleted whose number contains @keyword.
SELECT p.PROD_base_Product_id, p.product_nr, n.product_name, n.description, p.active
FROM PROD_base_Product p
LEFT JOIN PROD_base_Product_Name n ON n.fk_PROD_base_Product_id = p.PROD_base_Product_id AND n.fk_language_id = @fk_language_id
WHERE p.hide = 0 AND p.product_nr LIKE '%' || @keyword || '%'
ORDER BY p.product_nr;
