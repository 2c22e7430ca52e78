-- udsp_VOTE_Load_VotingPages(@pageId, @contactId): 018 Vote.LoadVotingPages: the voting pages below page @pageId (pages
-- with a container that holds a ContactVoting object, class 75) that contact @contactId may see (the page offers no
-- category topic, or the contact is subscribed to one of them), in tree order; each with the number of contacts that
-- voted on it, the status of its relation and the end of the voting (property DateTo of the voting object, yyyy-mm-dd,
-- empty when open-ended).
SELECT p.obj_id,
    (SELECT COUNT(DISTINCT v.fk_nl_contact_id) FROM VOTE_Data_Vote v WHERE v.fk_obj_id_page = p.obj_id) AS vote_count,
    p.status,
    IFNULL((SELECT pv.[value] FROM OBJ_RELATIONS rc
        INNER JOIN OBJ_RELATIONS rv ON rv.parent_obj_id = rc.child_obj_id AND rv.status < 9
        INNER JOIN OBJ o ON o.obj_id = rv.child_obj_id AND o.obj_class_id = 75
        INNER JOIN OBJ_PROP_VALUE pv ON pv.obj_id = o.obj_id
        INNER JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = pv.obj_prop_field_id AND f.propertyname = 'DateTo'
        WHERE rc.parent_obj_id = p.obj_id AND rc.status < 9 LIMIT 1), '') AS date_to
FROM GetChildObjects(0, @pageId) p
WHERE p.obj_class_id = 3 AND p.type = 1 AND p.status < 9
    AND EXISTS (SELECT 1 FROM OBJ_RELATIONS rc
        INNER JOIN OBJ_RELATIONS rv ON rv.parent_obj_id = rc.child_obj_id AND rv.status < 9
        INNER JOIN OBJ o ON o.obj_id = rv.child_obj_id AND o.obj_class_id = 75
        WHERE rc.parent_obj_id = p.obj_id AND rc.status < 9)
    AND (NOT EXISTS (SELECT 1 FROM NL_OBJ_CATEGORIES_TOPICS ot WHERE ot.fk_obj_id = p.obj_id)
        OR EXISTS (SELECT 1 FROM NL_OBJ_CATEGORIES_TOPICS ot
            INNER JOIN NL_CONTACT_CATEGORIES_TOPICS ct ON ct.fk_categories_topics_id = ot.fk_categories_topics_id
            WHERE ot.fk_obj_id = p.obj_id AND ct.fk_contact_id = @contactId AND ct.checked = 1))
ORDER BY p.level, p.parentPosition, p.position;
