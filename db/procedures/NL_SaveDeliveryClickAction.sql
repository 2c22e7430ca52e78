-- NL_SaveDeliveryClickAction(@contact_id, @obj_id, @newsletterdelivery_id, @target, @obj_type): one click of a
-- newsletter contact on a link of a delivery (CULandingPage).
INSERT INTO NL_DELIVERY_CLICKACTION (fk_newsletterdelivery_id, fk_contact_id, fk_obj_id, obj_type, target)
VALUES (@newsletterdelivery_id, @contact_id, @obj_id, @obj_type, @target);
