-- udsp_PROD_Select_Accessories_By_Category_ID(@category_id, @fk_language_id, @accessories_name, @accessories_nr)
-- (034 Model_PROD_base_Product_Accessories._GetAccessoriesByCategoryID): the accessories (not deleted) in one of the
-- accessory categories of the comma-separated list @category_id (all with an empty list) whose name and number
-- contain @accessories_name and @accessories_nr.
SELECT p.PROD_base_Product_id, p.product_nr, n.product_name, n.description
FROM PROD_base_Product p
LEFT JOIN PROD_base_Product_Name n ON n.fk_PROD_base_Product_id = p.PROD_base_Product_id AND n.fk_language_id = @fk_language_id
WHERE p.hide = 0 AND p.accessories_switch = 1
    AND (COALESCE(@category_id, '') = '' OR EXISTS (SELECT 1 FROM PROD_base_Product_Category pc
        WHERE pc.fk_PROD_base_Product_id = p.PROD_base_Product_id AND pc.hide = 0 AND pc.product_accessories_switch = 2
        AND (',' || @category_id || ',') LIKE ('%,' || pc.fk_PROD_base_Category_id || ',%')))
    AND COALESCE(n.product_name, '') LIKE '%' || COALESCE(@accessories_name, '') || '%'
    AND COALESCE(p.product_nr, '') LIKE '%' || COALESCE(@accessories_nr, '') || '%'
ORDER BY n.product_name;
