-- udsp_PROD_Select_All_Object_Categories(@fk_language_id, @obj_id, @button_reference, @category_id): the product category tree
-- below @category_id (0: from the top) in tree order, each with its level, name in the language, parent, and
-- whether the object @obj_id has it under the button @button_reference (product_categories.aspx).
WITH RECURSIVE tree(id, parent_id, level, sortkey) AS (
    SELECT r.fk_PROD_base_Category_id_child, r.fk_PROD_base_Category_id_parent, 0, printf('%06d', r.position) || '.' || printf('%08d', r.fk_PROD_base_Category_id_child)
    FROM PROD_base_Category_Relation r WHERE r.fk_PROD_base_Category_id_parent = COALESCE(@category_id, 0) AND r.hide = 0
    UNION ALL
    SELECT r.fk_PROD_base_Category_id_child, r.fk_PROD_base_Category_id_parent, t.level + 1, t.sortkey || '/' || printf('%06d', r.position) || '.' || printf('%08d', r.fk_PROD_base_Category_id_child)
    FROM tree t JOIN PROD_base_Category_Relation r ON r.fk_PROD_base_Category_id_parent = t.id AND r.hide = 0
)
SELECT t.id AS PROD_base_Category_id, t.parent_id, t.level, COALESCE(n.categoryName, '') AS categoryname,
    CASE WHEN EXISTS (SELECT 1 FROM PROD_Base_Object_Category o WHERE o.fk_obj_id = @obj_id AND o.button_reference = @button_reference
        AND o.fk_PROD_base_Category_id = t.id) THEN 1 ELSE 0 END AS checked,
    'True' AS selectable
FROM tree t JOIN PROD_base_Category c ON c.PROD_base_Category_id = t.id AND c.hide = 0
LEFT JOIN PROD_base_Category_Name n ON n.fk_PROD_base_Category_id = t.id AND n.fk_language_id = @fk_language_id
ORDER BY t.sortkey;
