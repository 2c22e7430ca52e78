-- udsp_Insert_NL_DELIVERY_SelectionDefinition(@Delivery_id, @obj_id_Newsletter): 005 Delivery.CreateDelivery, after the
-- topics' subscribers are inserted: stores the newsletter's criteria with the delivery and takes out the recipients who
-- fail them, as udsp_NL_GetTotalContacts counts: an address field (type 1) equal to / containing the value, a topic or
-- category subscribed (2), a newsletter received or opened or not (3, as there; its newsletter and template from the
-- newsletter's row, in another delivery than this one); a panel holds when one of its rows does (ConditionInPanel 1, OR)
-- or all do (0, AND); the panels joined by ConditionOutPanel (1 OR: one must hold, 0 AND: all).
INSERT INTO NL_DELIVERY_SelectionDefinition (fk_delivery_id, fk_nl_OBJ_SelectionDefinition_id, Panel_Id, ConditionInPanel,
    ConditionOutPanel, Selectionfield_type, fk_categories_id, fk_categories_topics_id, fk_CUB_sys_ConditionField_id,
    fk_CUB_sys_ConditionFunction_id, searchValue_Text)
SELECT @Delivery_id, nl_OBJ_SelectionDefinition_id, Panel_Id, ConditionInPanel, ConditionOutPanel, Selectionfield_type,
    fk_categories_id, fk_categories_topics_id, fk_CUB_sys_ConditionField_id, fk_CUB_sys_ConditionFunction_id, searchValue_Text
FROM NL_OBJ_SelectionDefinition WHERE fk_obj_id_Newsletter = @obj_id_Newsletter AND Hide = 0;
DECLARE @orOut INT;
SELECT @orOut = MAX(COALESCE(ConditionOutPanel, 0)) FROM NL_DELIVERY_SelectionDefinition WHERE fk_delivery_id = @Delivery_id;
WITH panels AS (
    SELECT dc.fk_contact_id AS contact_id, COUNT(*) AS n, MAX(COALESCE(s.ConditionInPanel, 0)) AS orIn, SUM(CASE s.Selectionfield_type
        WHEN 1 THEN COALESCE(CASE f.fieldName WHEN 'firstname' THEN c.firstname WHEN 'surname' THEN c.surname WHEN 'company' THEN c.company
            WHEN 'postalcode' THEN c.postalcode WHEN 'city' THEN c.city WHEN 'email' THEN c.email END, '')
            LIKE (CASE WHEN fn.operator = 'LIKE' THEN '%' || s.searchValue_Text || '%' ELSE s.searchValue_Text END)
        WHEN 2 THEN EXISTS (SELECT 1 FROM NL_CONTACT_CATEGORIES_TOPICS cct INNER JOIN NL_CATEGORIES_TOPICS ct ON ct.categories_topics_id = cct.fk_categories_topics_id
            WHERE cct.fk_contact_id = c.contact_id AND cct.checked = 1 AND (ct.categories_topics_id = s.fk_categories_topics_id
            OR (COALESCE(s.fk_categories_topics_id, 0) = 0 AND ct.fk_categories_id = s.fk_categories_id)))
        WHEN 3 THEN EXISTS (SELECT 1 FROM NL_DELIVERY d INNER JOIN NL_DELIVERY_CONTACT r ON r.fk_delivery_id = d.delivery_id
            WHERE r.fk_contact_id = c.contact_id AND r.fk_delivery_id <> dc.fk_delivery_id AND (d.newsletter_id = o.fk_newsletter_id
            OR COALESCE(o.fk_newsletter_id, 0) = 0 AND getPropertyByName(d.newsletter_id, 'ReferenceTemplateID', 0) = o.fk_obj_id_NewsletterTemplate)
            AND (f.fieldName <> 'NL_DELIVERY_OPEN' OR EXISTS (SELECT 1 FROM NL_DELIVERY_OPEN op
            WHERE op.fk_newsletterdelivery_id = d.newsletterdelivery_id AND op.fk_contact_id = c.contact_id))) = (COALESCE(o.searchValue_number, 1) <> 0)
        ELSE 0 END) AS hits
    FROM NL_DELIVERY_CONTACT dc INNER JOIN NL_CONTACT c ON c.contact_id = dc.fk_contact_id
        INNER JOIN NL_DELIVERY_SelectionDefinition s ON s.fk_delivery_id = dc.fk_delivery_id
        LEFT JOIN _CUB_sys_ConditionField f ON f._CUB_sys_ConditionField_id = s.fk_CUB_sys_ConditionField_id
        LEFT JOIN _CUB_sys_ConditionFunction fn ON fn._CUB_sys_ConditionFunction_id = s.fk_CUB_sys_ConditionFunction_id
        LEFT JOIN NL_OBJ_SelectionDefinition o ON o.nl_OBJ_SelectionDefinition_id = s.fk_nl_OBJ_SelectionDefinition_id
    WHERE dc.fk_delivery_id = @Delivery_id GROUP BY dc.fk_contact_id, s.Panel_Id)
DELETE FROM NL_DELIVERY_CONTACT WHERE fk_delivery_id = @Delivery_id AND fk_contact_id IN (SELECT contact_id FROM panels GROUP BY contact_id
    HAVING CASE WHEN @orOut = 1 THEN MAX(hits > 0 AND (orIn = 1 OR hits = n)) ELSE MIN(hits > 0 AND (orIn = 1 OR hits = n)) END = 0);
