-- udsp_PROD_Check_Exist_Category(@id, @parent_id, @lang_id, @name)
-- (034 Model_PROD_base_Category._IsExist): how many other categories (not @id, not deleted) under the same parent
-- have the name @name in language @lang_id.
SELECT COUNT(*) FROM PROD_base_Category c
JOIN PROD_base_Category_Relation r ON r.fk_PROD_base_Category_id_child = c.PROD_base_Category_id AND r.hide = 0
JOIN PROD_base_Category_Name n ON n.fk_PROD_base_Category_id = c.PROD_base_Category_id
WHERE c.hide = 0 AND c.PROD_base_Category_id <> COALESCE(@id, 0) AND r.fk_PROD_base_Category_id_parent = COALESCE(@parent_id, 0)
    AND n.fk_language_id = @lang_id AND n.categoryName = @name;
