-- NL_ListObjCategoriesTobics(@ObjID, @ShowChecked) (036 CategoriesTopics.GetListObjCategoriesTopics, called positionally;
-- 019 UtilityCheck checks a registration's and a double opt-in's topics against it): the category topics the page
-- or form object offers, with their flags.
SELECT o.fk_obj_id, o.fk_categories_topics_id, o.checked, o.visible, o.mandatory
FROM NL_OBJ_CATEGORIES_TOPICS o INNER JOIN NL_CATEGORIES_TOPICS ct ON ct.categories_topics_id = o.fk_categories_topics_id
WHERE o.fk_obj_id = @ObjID
ORDER BY ct.position, o.fk_categories_topics_id;
