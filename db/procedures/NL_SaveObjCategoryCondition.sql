-- NL_SaveObjCategoryCondition(@fk_categories_id, @fk_obj_id, @and) (001 NewsletterCategories, ContactCategories; 019
-- CategoriesControl): sets the object's AND (1) / OR (0 or none) for the category.
INSERT OR REPLACE INTO NL_OBJ_CATEGORIES (fk_obj_id, fk_categories_id, AndCondition)
    SELECT @fk_obj_id, @fk_categories_id, COALESCE(@and, 0) WHERE @fk_categories_id IS NOT NULL AND @fk_obj_id IS NOT NULL;
