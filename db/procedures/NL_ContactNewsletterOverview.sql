-- NL_ContactNewsletterOverview(@contact, @type) (001 NewsletterOverview, the contact's newsletter tab): the deliveries
-- sent to the contact, newest first, with the outbox, the first open, the clicks; type (and the filter @type, -1 all):
-- 1 newsletters, 2 the other deliveries (autoresponders), 0 tests. No error is kept for a delivery.
SELECT d.delivery_id, d.newsletter_id, d.fk_language_id AS language_id, d.delivery_id AS groupNum,
    COALESCE(d.Titel, n.caption, n.objname, '') AS titel, COALESCE(ob.caption, ob.objname, '') AS outbox, dc.created,
    op.created AS open_date, dc.status, '' AS errormessage, CASE WHEN d.test = 1 THEN 0 WHEN d.obj_type = 23 THEN 1 ELSE 2 END AS type,
    (SELECT COUNT(*) FROM NL_DELIVERY_CLICKACTION k WHERE k.fk_newsletterdelivery_id = d.newsletterdelivery_id AND k.fk_contact_id = dc.fk_contact_id) AS click
FROM NL_DELIVERY_CONTACT dc
    INNER JOIN NL_DELIVERY d ON d.delivery_id = dc.fk_delivery_id
    LEFT JOIN OBJ n ON n.obj_id = d.newsletter_id
    LEFT JOIN OBJ ob ON ob.obj_id = (SELECT r.parent_obj_id FROM OBJ_RELATIONS r INNER JOIN OBJ p ON p.obj_id = r.parent_obj_id AND p.obj_class_id = 22
        WHERE r.child_obj_id = d.newsletter_id LIMIT 1)
    LEFT JOIN NL_DELIVERY_OPEN op ON op.open_id = (SELECT MIN(o.open_id) FROM NL_DELIVERY_OPEN o
        WHERE o.fk_newsletterdelivery_id = d.newsletterdelivery_id AND o.fk_contact_id = dc.fk_contact_id)
WHERE dc.fk_contact_id = @contact AND (@type = -1 OR @type = CASE WHEN d.test = 1 THEN 0 WHEN d.obj_type = 23 THEN 1 ELSE 2 END)
ORDER BY dc.created DESC;
