-- NL_CheckCategoryCondition(@obj_id, @category) (001 NewsletterCategories, FormCategories, ContactCategories; 019
-- CategoriesControl): the object's AND (1) / OR (0) for the category's topics.
SELECT AndCondition FROM NL_OBJ_CATEGORIES WHERE fk_obj_id = @obj_id AND fk_categories_id = @category;
