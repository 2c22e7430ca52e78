-- udsp_PROD_Select_Category(@PROD_base_Category_id, @fk_language_id, @inCategory_ID, @inLanguage_ID)
-- (034 Model_PROD_base_Category._Read; 004 ProductDataPool.GetCategory names them @inCategory_ID, @inLanguage_ID): a
-- category that is not deleted, with its name in the language, its parent (0 at the top level) and its position there.
SELECT c.PROD_base_Category_id, c.category_product, c.category_accessories, c.category_nr, c.image, c.active,
    n.PROD_base_Category_Name_id, n.categoryName, n.description,
    COALESCE(r.position, 0) AS position, COALESCE(r.fk_PROD_base_Category_id_parent, 0) AS fk_PROD_base_Category_id_parent,
    pn.categoryName AS parentCategoryName,
    c.date_Created, c.date_Modified, c.fk_Contact_Id_Created, c.fk_Contact_Id_Modified, c.hide
FROM PROD_base_Category c
LEFT JOIN PROD_base_Category_Name n ON n.fk_PROD_base_Category_id = c.PROD_base_Category_id AND n.fk_language_id = COALESCE(@fk_language_id, @inLanguage_ID)
LEFT JOIN PROD_base_Category_Relation r ON r.fk_PROD_base_Category_id_child = c.PROD_base_Category_id AND r.hide = 0
LEFT JOIN PROD_base_Category_Name pn ON pn.fk_PROD_base_Category_id = r.fk_PROD_base_Category_id_parent AND pn.fk_language_id = COALESCE(@fk_language_id, @inLanguage_ID)
WHERE c.hide = 0 AND c.PROD_base_Category_id = COALESCE(@PROD_base_Category_id, @inCategory_ID);
