-- NL_ListContactTopicsAdmin(@language_id, @contact_id) (036 Categories.Load; 001 ContactCategories lists each
-- category's topics with a box checked when the contact is subscribed; checked and visible are bits, as 001 compares "True"):
SELECT ct.categories_topics_id, ct.fk_categories_id, ct.fk_topics_id, t.topics AS Topic,
    cct.checked, ct.visible,
    c.edittext AS CategoryEditText, t.showtext AS ShowText, t.text AS TopicText, t.individualLanguage AS IndividualLanguage
FROM NL_CATEGORIES_TOPICS ct
    INNER JOIN NL_TOPICS t ON t.topics_id = ct.fk_topics_id AND t.fk_language_id = @language_id
    LEFT JOIN NL_CATEGORIES c ON c.categories_id = ct.fk_categories_id AND c.fk_language_id = @language_id
    LEFT JOIN NL_CONTACT_CATEGORIES_TOPICS cct ON cct.fk_categories_topics_id = ct.categories_topics_id AND cct.fk_contact_id = @contact_id
WHERE ct.status = 1 ORDER BY ct.fk_categories_id, ct.position;
