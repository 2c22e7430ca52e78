-- udsp_NL_ContactNewsletterOverview(@contact, @type, @PageIndex, @PageSize, @SortExpression, @SortDirection, @RowAffected OUTPUT)
-- 001 NewsletterOverview with CU setting ContactActivityNewsletterOverview 1: the rows of NL_ContactNewsletterOverview,
-- page @PageIndex (from 0) of @PageSize, sorted by the column @SortExpression (else created), @SortDirection ASC or DESC;
-- @RowAffected all the rows.
WITH o AS (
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
WHERE dc.fk_contact_id = @contact AND (@type = -1 OR @type = CASE WHEN d.test = 1 THEN 0 WHEN d.obj_type = 23 THEN 1 ELSE 2 END))
SELECT * FROM o
ORDER BY CASE WHEN UPPER(@SortDirection) = 'DESC' THEN NULL ELSE CASE LOWER(@SortExpression) WHEN 'delivery_id' THEN delivery_id
        WHEN 'newsletter_id' THEN newsletter_id WHEN 'titel' THEN titel WHEN 'outbox' THEN outbox WHEN 'open_date' THEN open_date
        WHEN 'status' THEN status WHEN 'click' THEN click WHEN 'errormessage' THEN errormessage ELSE created END END,
    CASE WHEN UPPER(@SortDirection) = 'DESC' THEN CASE LOWER(@SortExpression) WHEN 'delivery_id' THEN delivery_id
        WHEN 'newsletter_id' THEN newsletter_id WHEN 'titel' THEN titel WHEN 'outbox' THEN outbox WHEN 'open_date' THEN open_date
        WHEN 'status' THEN status WHEN 'click' THEN click WHEN 'errormessage' THEN errormessage ELSE created END END DESC, delivery_id
LIMIT @PageSize OFFSET @PageIndex * @PageSize;
SELECT COUNT(*) AS [@RowAffected] FROM NL_DELIVERY_CONTACT dc INNER JOIN NL_DELIVERY d ON d.delivery_id = dc.fk_delivery_id
WHERE dc.fk_contact_id = @contact AND (@type = -1 OR @type = CASE WHEN d.test = 1 THEN 0 WHEN d.obj_type = 23 THEN 1 ELSE 2 END);
