-- udsp_PROD_Select_Categories_Of_Accessories(@parent_id, @fk_language_id)
-- (034 Model_PROD_base_Category._GetAccessoriesCategories): the accessory categories directly under @parent_id (0 the top level), in
-- their order, with their names in @fk_language_id and how many such children each has (childs).
SELECT c.PROD_base_Category_id, n.categoryName, c.category_nr, c.active, r.position,
    (SELECT COUNT(*) FROM PROD_base_Category_Relation rr JOIN PROD_base_Category cc ON cc.PROD_base_Category_id = rr.fk_PROD_base_Category_id_child
     WHERE rr.fk_PROD_base_Category_id_parent = c.PROD_base_Category_id AND rr.hide = 0 AND cc.hide = 0 AND cc.category_accessories = 1) AS childs
FROM PROD_base_Category_Relation r
JOIN PROD_base_Category c ON c.PROD_base_Category_id = r.fk_PROD_base_Category_id_child
LEFT JOIN PROD_base_Category_Name n ON n.fk_PROD_base_Category_id = c.PROD_base_Category_id AND n.fk_language_id = @fk_language_id
WHERE r.fk_PROD_base_Category_id_parent = @parent_id AND r.hide = 0 AND c.hide = 0 AND c.category_accessories = 1
ORDER BY r.position, c.PROD_base_Category_id;
