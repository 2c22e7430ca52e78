-- NL_InsertMatchingContactsPreview(@Obj_id, @Delivery_id, @NewsletterDelivery_id, @language_id, @inserted OUTPUT): 005
-- Delivery.InsertMatchingContacts: the recipients of the delivery, each contact of the delivery's language with an
-- e-mail address who subscribed (checked) to a category topic the newsletter @Obj_id goes to; @inserted how many.
INSERT INTO NL_DELIVERY_CONTACT_PREVIEW (fk_delivery_id, fk_contact_id, status)
    SELECT DISTINCT @Delivery_id, c.contact_id, 0 FROM NL_CONTACT c
        INNER JOIN NL_CONTACT_CATEGORIES_TOPICS s ON s.fk_contact_id = c.contact_id AND s.checked = 1
        INNER JOIN NL_OBJ_CATEGORIES_TOPICS t ON t.fk_categories_topics_id = s.fk_categories_topics_id AND t.fk_obj_id = @Obj_id AND t.checked = 1
    WHERE COALESCE(c.email, '') <> '' AND COALESCE(c.fk_language_id, 0) = COALESCE(@language_id, 0);
SELECT changes() AS [@inserted];
