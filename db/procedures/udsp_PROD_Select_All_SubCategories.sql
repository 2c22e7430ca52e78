-- udsp_PROD_Select_All_SubCategories(@inParentCategoryId, @inLanguageId, @inContainerId, @inLevelCount, @inMustHasProduct)
-- (004 ProductDataPool.GetSubCategories, the filters of 027's category list): the categories below @inParentCategoryId
-- down to @inLevelCount levels (level 1 its children), named in @inLanguageId, Checked when the CU object
-- @inContainerId shows them; with @inMustHasProduct only those with a product.
WITH RECURSIVE tree(id, level) AS (
    SELECT fk_PROD_base_Category_id_child, 1 FROM PROD_base_Category_Relation WHERE fk_PROD_base_Category_id_parent = @inParentCategoryId AND hide = 0
    UNION ALL
    SELECT r.fk_PROD_base_Category_id_child, t.level + 1 FROM PROD_base_Category_Relation r INNER JOIN tree t ON r.fk_PROD_base_Category_id_parent = t.id
    WHERE r.hide = 0 AND t.level < COALESCE(@inLevelCount, 1))
SELECT c.PROD_base_Category_id, n.categoryName, t.level,
    CASE WHEN EXISTS (SELECT 1 FROM PROD_Base_Object_Category oc WHERE oc.fk_obj_id = @inContainerId AND oc.fk_PROD_base_Category_id = c.PROD_base_Category_id)
        THEN 1 ELSE 0 END AS Checked
FROM tree t
INNER JOIN PROD_base_Category c ON c.PROD_base_Category_id = t.id AND c.hide = 0
LEFT JOIN PROD_base_Category_Name n ON n.fk_PROD_base_Category_id = c.PROD_base_Category_id AND n.fk_language_id = @inLanguageId
WHERE COALESCE(@inMustHasProduct, 0) = 0 OR EXISTS (SELECT 1 FROM PROD_base_Product_Category pc WHERE pc.fk_PROD_base_Category_id = c.PROD_base_Category_id AND pc.hide = 0)
ORDER BY t.level, n.categoryName;
