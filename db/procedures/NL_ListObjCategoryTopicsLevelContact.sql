-- NL_ListObjCategoryTopicsLevelContact(@LanguageID, @ContactID, @ObjID, @CategoryID, @ParentID, @IncludeParent,
-- @ForNLRegInternal) (036 CategoriesTopics.LoadContactObjCategoryTopicsLevel, the public forms' topic boxes): as
-- NL_ListObjCategoryTopicsLevel, checked where the contact is subscribed (a new contact: the object's preselection).
SELECT ct.categories_topics_id, ct.fk_categories_id, c.categories AS Category, ct.fk_topics_id, t.topics AS Topic,
    CASE WHEN COALESCE(@ContactID, 0) = 0 THEN o.checked ELSE COALESCE(cct.checked, 0) END AS TopicChecked,
    ct.position AS TopicPosition, c.categories AS TopicTitle, t.showtext AS ShowText, c.edittext AS CategoryEditText,
    t.text AS TopicText, t.individualLanguage AS IndividualLanguage
FROM NL_OBJ_CATEGORIES_TOPICS o
    INNER JOIN NL_CATEGORIES_TOPICS ct ON ct.categories_topics_id = o.fk_categories_topics_id
    INNER JOIN NL_CATEGORIES c ON c.categories_id = ct.fk_categories_id AND c.fk_language_id = @LanguageID
    INNER JOIN NL_TOPICS t ON t.topics_id = ct.fk_topics_id AND t.fk_language_id = @LanguageID
    LEFT JOIN NL_CONTACT_CATEGORIES_TOPICS cct ON cct.fk_categories_topics_id = ct.categories_topics_id AND cct.fk_contact_id = @ContactID
WHERE o.fk_obj_id = @ObjID AND o.visible = 1 AND ct.status = 1 AND COALESCE(ct.fk_parent_topics_id, 0) = COALESCE(@ParentID, 0)
    AND (COALESCE(@CategoryID, 0) = 0 OR ct.fk_categories_id = @CategoryID)
ORDER BY c.position, ct.position;
