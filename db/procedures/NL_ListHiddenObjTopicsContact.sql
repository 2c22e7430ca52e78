-- NL_ListHiddenObjTopicsContact(@ContactID, @ObjID) (036 CategoriesTopics.LoadHiddenContactObjTopics): the topics the
-- contact is subscribed to that the object does not show, so that a form's save keeps them.
SELECT cct.fk_categories_topics_id AS categories_topics_id FROM NL_CONTACT_CATEGORIES_TOPICS cct
WHERE cct.fk_contact_id = @ContactID AND cct.checked = 1 AND cct.fk_categories_topics_id NOT IN
    (SELECT fk_categories_topics_id FROM NL_OBJ_CATEGORIES_TOPICS WHERE fk_obj_id = @ObjID AND visible = 1);
