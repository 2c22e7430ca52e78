-- NL_ListContactObjTopicsAdmin(@language_id, @contact_id, @obj_id) (036 Categories.Load with a contact and an object):
-- the topics the object offers, checked where the contact is subscribed.
SELECT ct.categories_topics_id, ct.fk_categories_id, ct.fk_topics_id, t.topics AS Topic, cct.checked, o.visible, o.mandatory,
    o.LockVisibleForEditor, c.edittext AS CategoryEditText, t.showtext AS ShowText, t.text AS TopicText, t.individualLanguage AS IndividualLanguage
FROM NL_OBJ_CATEGORIES_TOPICS o
    INNER JOIN NL_CATEGORIES_TOPICS ct ON ct.categories_topics_id = o.fk_categories_topics_id
    INNER JOIN NL_TOPICS t ON t.topics_id = ct.fk_topics_id AND t.fk_language_id = @language_id
    LEFT JOIN NL_CATEGORIES c ON c.categories_id = ct.fk_categories_id AND c.fk_language_id = @language_id
    LEFT JOIN NL_CONTACT_CATEGORIES_TOPICS cct ON cct.fk_categories_topics_id = ct.categories_topics_id AND cct.fk_contact_id = @contact_id
WHERE o.fk_obj_id = @obj_id AND ct.status = 1 ORDER BY ct.fk_categories_id, ct.position;
