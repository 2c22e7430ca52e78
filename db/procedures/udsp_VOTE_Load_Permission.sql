-- udsp_VOTE_Load_Permission(@pageId, @contactId): 018 Vote.CheckVotingPagePermission: one row for the voting page
-- @pageId (a page with a container that holds a ContactVoting object, class 75), none for any other id.
-- AlreadyVoted: the contact has votes on it; IsActive: its voting has not ended (property DateTo of the voting object,
-- yyyy-mm-dd, empty when open-ended); AccessGranted: the page offers no category topic or the contact is subscribed to
-- one of them; Editable: both, the contact may cast or change the vote; Status: the status of the page's relation.
SELECT
    CASE WHEN EXISTS (SELECT 1 FROM VOTE_Data_Vote v WHERE v.fk_obj_id_page = x.page AND v.fk_nl_contact_id = @contactId) THEN 1 ELSE 0 END AS AlreadyVoted,
    CASE WHEN x.date_to = '' OR date(x.date_to) >= date('now', 'localtime') THEN 1 ELSE 0 END AS IsActive,
    CASE WHEN (x.date_to = '' OR date(x.date_to) >= date('now', 'localtime')) AND x.granted = 1 THEN 1 ELSE 0 END AS Editable,
    x.granted AS AccessGranted,
    x.status AS Status
FROM (SELECT r.child_obj_id AS page, r.status,
        IFNULL((SELECT pv.[value] FROM OBJ_PROP_VALUE pv
            INNER JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = pv.obj_prop_field_id AND f.propertyname = 'DateTo'
            WHERE pv.obj_id = vo.obj_id), '') AS date_to,
        CASE WHEN NOT EXISTS (SELECT 1 FROM NL_OBJ_CATEGORIES_TOPICS ot WHERE ot.fk_obj_id = r.child_obj_id)
            OR EXISTS (SELECT 1 FROM NL_OBJ_CATEGORIES_TOPICS ot
                INNER JOIN NL_CONTACT_CATEGORIES_TOPICS ct ON ct.fk_categories_topics_id = ot.fk_categories_topics_id
                WHERE ot.fk_obj_id = r.child_obj_id AND ct.fk_contact_id = @contactId AND ct.checked = 1) THEN 1 ELSE 0 END AS granted
    FROM OBJ_RELATIONS r
    INNER JOIN OBJ p ON p.obj_id = r.child_obj_id AND p.obj_class_id = 3
    INNER JOIN OBJ_RELATIONS rc ON rc.parent_obj_id = r.child_obj_id AND rc.status < 9
    INNER JOIN OBJ_RELATIONS rv ON rv.parent_obj_id = rc.child_obj_id AND rv.status < 9
    INNER JOIN OBJ vo ON vo.obj_id = rv.child_obj_id AND vo.obj_class_id = 75
    WHERE r.child_obj_id = @pageId AND r.type = 1 AND r.status < 9
    LIMIT 1) x;
