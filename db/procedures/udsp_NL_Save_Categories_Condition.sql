-- udsp_NL_Save_Categories_Condition(@fk_obj_id, @and, @categoryID) (001 ObjCategories, FormCategories): whether the
-- object's recipients need a topic of every one of its categories (1, AND) or of any (0, OR).
INSERT OR REPLACE INTO NL_OBJ_CATEGORIES (fk_obj_id, fk_categories_id, AndCondition)
    SELECT @fk_obj_id, CAST(@categoryID AS INT), CAST(@and AS INT) WHERE TRIM(COALESCE(@categoryID, '')) <> '';
