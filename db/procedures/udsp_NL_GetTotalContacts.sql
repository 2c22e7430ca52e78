-- udsp_NL_GetTotalContacts(@Obj_id, @nl_selection_definition_id, @language_id, @RoleId) (001 ObjCategories' recipient
-- numbers): the contacts of the language subscribed to a topic the object offers (to one of each of its categories
-- where NL_OBJ_CATEGORIES says AND) that meet its criteria (NL_OBJ_SelectionDefinition): an address field
-- (selectionfield type 1) equal to / containing the value, a topic or category subscribed (2), the newsletter chosen (or
-- one made from the template chosen) received or opened (3, its field NL_DELIVERY_CONTACT or NL_DELIVERY_OPEN) or not
-- (searchValue_number 1 or 0); within a panel the rows joined by its ConditionInPanel, the panels by ConditionOutPanel
-- (0 AND, 1 OR): with OR one panel must hold, with AND none may fail.
WITH panels AS (
    SELECT c.contact_id, COUNT(*) AS n, MAX(COALESCE(s.ConditionInPanel, 0)) AS orIn, SUM(CASE s.Selectionfield_type
        WHEN 1 THEN COALESCE(CASE f.fieldName WHEN 'firstname' THEN c.firstname WHEN 'surname' THEN c.surname WHEN 'company' THEN c.company
            WHEN 'postalcode' THEN c.postalcode WHEN 'city' THEN c.city WHEN 'email' THEN c.email END, '')
            LIKE (CASE WHEN fn.operator = 'LIKE' THEN '%' || s.searchValue_Text || '%' ELSE s.searchValue_Text END)
        WHEN 2 THEN EXISTS (SELECT 1 FROM NL_CONTACT_CATEGORIES_TOPICS cct INNER JOIN NL_CATEGORIES_TOPICS ct ON ct.categories_topics_id = cct.fk_categories_topics_id
            WHERE cct.fk_contact_id = c.contact_id AND cct.checked = 1 AND (ct.categories_topics_id = s.fk_categories_topics_id
            OR (COALESCE(s.fk_categories_topics_id, 0) = 0 AND ct.fk_categories_id = s.fk_categories_id)))
        WHEN 3 THEN EXISTS (SELECT 1 FROM NL_DELIVERY d INNER JOIN NL_DELIVERY_CONTACT dc ON dc.fk_delivery_id = d.delivery_id
            WHERE dc.fk_contact_id = c.contact_id AND (d.newsletter_id = s.fk_newsletter_id OR COALESCE(s.fk_newsletter_id, 0) = 0
            AND getPropertyByName(d.newsletter_id, 'ReferenceTemplateID', 0) = s.fk_obj_id_NewsletterTemplate) AND (f.fieldName <> 'NL_DELIVERY_OPEN'
            OR EXISTS (SELECT 1 FROM NL_DELIVERY_OPEN op WHERE op.fk_newsletterdelivery_id = d.newsletterdelivery_id AND op.fk_contact_id = c.contact_id)))
            = (COALESCE(s.searchValue_number, 1) <> 0)
        ELSE 0 END) AS hits
    FROM NL_CONTACT c INNER JOIN NL_OBJ_SelectionDefinition s ON s.fk_obj_id_Newsletter = @Obj_id AND s.Hide = 0
        LEFT JOIN _CUB_sys_ConditionField f ON f._CUB_sys_ConditionField_id = s.fk_CUB_sys_ConditionField_id
        LEFT JOIN _CUB_sys_ConditionFunction fn ON fn._CUB_sys_ConditionFunction_id = s.fk_CUB_sys_ConditionFunction_id
    WHERE c.fk_language_id = @language_id GROUP BY c.contact_id, s.Panel_Id)
SELECT COUNT(*) FROM NL_CONTACT c
WHERE c.fk_language_id = @language_id
  AND EXISTS (SELECT 1 FROM NL_CONTACT_CATEGORIES_TOPICS cct INNER JOIN NL_OBJ_CATEGORIES_TOPICS o
        ON o.fk_categories_topics_id = cct.fk_categories_topics_id AND o.fk_obj_id = @Obj_id AND o.checked = 1
      WHERE cct.fk_contact_id = c.contact_id AND cct.checked = 1)
  AND NOT EXISTS (SELECT 1 FROM NL_OBJ_CATEGORIES oc INNER JOIN NL_CATEGORIES_TOPICS ct ON ct.fk_categories_id = oc.fk_categories_id
        INNER JOIN NL_OBJ_CATEGORIES_TOPICS o ON o.fk_categories_topics_id = ct.categories_topics_id AND o.fk_obj_id = @Obj_id AND o.checked = 1
      WHERE oc.fk_obj_id = @Obj_id AND oc.AndCondition = 1 AND NOT EXISTS (SELECT 1 FROM NL_CONTACT_CATEGORIES_TOPICS cct
        INNER JOIN NL_CATEGORIES_TOPICS ct2 ON ct2.categories_topics_id = cct.fk_categories_topics_id
        INNER JOIN NL_OBJ_CATEGORIES_TOPICS o2 ON o2.fk_categories_topics_id = ct2.categories_topics_id AND o2.fk_obj_id = @Obj_id AND o2.checked = 1
        WHERE cct.fk_contact_id = c.contact_id AND cct.checked = 1 AND ct2.fk_categories_id = oc.fk_categories_id))
  AND CASE WHEN (SELECT MAX(COALESCE(ConditionOutPanel, 0)) FROM NL_OBJ_SelectionDefinition WHERE fk_obj_id_Newsletter = @Obj_id AND Hide = 0) = 1
    THEN EXISTS (SELECT 1 FROM panels p WHERE p.contact_id = c.contact_id AND p.hits > 0 AND (p.orIn = 1 OR p.hits = p.n))
    ELSE NOT EXISTS (SELECT 1 FROM panels p WHERE p.contact_id = c.contact_id AND NOT (p.hits > 0 AND (p.orIn = 1 OR p.hits = p.n))) END;
