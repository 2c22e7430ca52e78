-- NL_ContactNewsletterOverview(@contact, @type): 001's NewsletterOverview (setting ContactActivityNewsletterOverview off):
-- the newsletter deliveries a contact received, newest first, of a type (-1 all, 0 test, 1 newsletter): the
-- newsletter's title and its outbox (the parent object of class 22), sent and first opened.
SELECT dc.fk_delivery_id AS delivery_id, d.newsletter_id, d.fk_language_id AS language_id, IFNULL(n.caption, n.objname) AS titel,
    IFNULL(o.caption, o.objname) AS outbox, dc.created, op.created AS open_date, dc.status, '' AS errormessage, 0 AS click,
    dc.delivery_contact_id AS groupNum, CASE WHEN d.test = 1 THEN 0 ELSE 1 END AS type
FROM NL_DELIVERY_CONTACT dc
    INNER JOIN NL_DELIVERY d ON d.delivery_id = dc.fk_delivery_id
    LEFT JOIN OBJ n ON n.obj_id = d.newsletter_id
    LEFT JOIN OBJ o ON o.obj_id = (SELECT r.parent_obj_id FROM OBJ_RELATIONS r INNER JOIN OBJ p ON p.obj_id = r.parent_obj_id
        WHERE r.child_obj_id = d.newsletter_id AND p.obj_class_id = 22 LIMIT 1)
    LEFT JOIN NL_DELIVERY_OPEN op ON op.open_id = (SELECT MIN(open_id) FROM NL_DELIVERY_OPEN WHERE fk_deliverycontact_id = dc.delivery_contact_id)
WHERE dc.fk_contact_id = @contact AND (IFNULL(@type, -1) = -1 OR (CASE WHEN d.test = 1 THEN 0 ELSE 1 END) = @type)
ORDER BY dc.created DESC;
