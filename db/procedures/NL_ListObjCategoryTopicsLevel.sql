-- NL_ListObjCategoryTopicsLevel(@LanguageID, @ParentID, @ObjID, @CategoryID) (036 CategoriesTopics
-- .LoadObjCategoryTopicsLevel): the visible topics the object offers on one level (@ParentID, 0 the top), in the
-- language, of one category or of all (@CategoryID 0); TopicChecked is the object's preselection.
SELECT ct.categories_topics_id, ct.fk_categories_id, c.categories AS Category, ct.fk_topics_id, t.topics AS Topic,
    o.checked AS TopicChecked, ct.position AS TopicPosition, c.categories AS TopicTitle, t.individualLanguage AS IndividualLanguage
FROM NL_OBJ_CATEGORIES_TOPICS o
    INNER JOIN NL_CATEGORIES_TOPICS ct ON ct.categories_topics_id = o.fk_categories_topics_id
    INNER JOIN NL_CATEGORIES c ON c.categories_id = ct.fk_categories_id AND c.fk_language_id = @LanguageID
    INNER JOIN NL_TOPICS t ON t.topics_id = ct.fk_topics_id AND t.fk_language_id = @LanguageID
WHERE o.fk_obj_id = @ObjID AND o.visible = 1 AND ct.status = 1 AND COALESCE(ct.fk_parent_topics_id, 0) = COALESCE(@ParentID, 0)
    AND (COALESCE(@CategoryID, 0) = 0 OR ct.fk_categories_id = @CategoryID)
ORDER BY c.position, ct.position;
