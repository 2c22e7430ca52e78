-- udsp_Delete_IndividualContent_Contact(@fk_delivery_id) (005 Delivery, 044 CUObjectSet, after the individual contents
-- of a delivery are written): drops the links of its contents to contacts who are not its recipients, and repeated ones.
DELETE FROM NL_DELIVERY_IndividualContent_Contact WHERE fk_NL_DELIVERY_IndividualContent_id IN
    (SELECT NL_DELIVERY_IndividualContent_id FROM NL_DELIVERY_IndividualContent WHERE fk_delivery_id = @fk_delivery_id)
    AND (fk_contact_id NOT IN (SELECT fk_contact_id FROM NL_DELIVERY_CONTACT WHERE fk_delivery_id = @fk_delivery_id)
        OR NL_DELIVERY_IndividualContent_Contact_id NOT IN (SELECT MIN(NL_DELIVERY_IndividualContent_Contact_id)
            FROM NL_DELIVERY_IndividualContent_Contact GROUP BY fk_NL_DELIVERY_IndividualContent_id, fk_contact_id));
