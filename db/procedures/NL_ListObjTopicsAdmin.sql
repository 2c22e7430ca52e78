-- NL_ListObjTopicsAdmin(@language_id, @obj_id) (036 Categories.Load with an object; 001 FormCategoriesEditor edits
-- which topics a form page offers): every active topic with the object's settings for it (bits, NULL where unset).
SELECT ct.categories_topics_id, ct.fk_categories_id, ct.fk_topics_id, t.topics AS Topic, o.checked, o.visible, o.mandatory,
    o.LockVisibleForEditor, o.PasswordCheck, o.LoginCheck, c.edittext AS CategoryEditText, t.showtext AS ShowText, t.text AS TopicText,
    t.individualLanguage AS IndividualLanguage
FROM NL_CATEGORIES_TOPICS ct
    INNER JOIN NL_TOPICS t ON t.topics_id = ct.fk_topics_id AND t.fk_language_id = @language_id
    LEFT JOIN NL_CATEGORIES c ON c.categories_id = ct.fk_categories_id AND c.fk_language_id = @language_id
    LEFT JOIN NL_OBJ_CATEGORIES_TOPICS o ON o.fk_categories_topics_id = ct.categories_topics_id AND o.fk_obj_id = @obj_id
WHERE ct.status = 1 ORDER BY ct.fk_categories_id, ct.position;
