-- udsp_Delete_IndividualContent_Contact(@fk_delivery_id) (005 Delivery, 044 CUObjectSet): drops the contacts' links
-- to the individual contents of a delivery.
DELETE FROM NL_DELIVERY_IndividualContent_Contact WHERE fk_NL_DELIVERY_IndividualContent_id IN
    (SELECT NL_DELIVERY_IndividualContent_id FROM NL_DELIVERY_IndividualContent WHERE fk_delivery_id = @fk_delivery_id);
