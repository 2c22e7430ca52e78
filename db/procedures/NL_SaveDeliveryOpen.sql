-- NL_SaveDeliveryOpen(@deliverycontact_id, @newsletterdelivery_id, @contact_id, @useragent): a recipient opened a
-- delivery (the open-tracking image, the archive page; Utility.SaveDeliveryOpen).
INSERT INTO NL_DELIVERY_OPEN (fk_deliverycontact_id, fk_newsletterdelivery_id, fk_contact_id, useragent)
VALUES (@deliverycontact_id, @newsletterdelivery_id, @contact_id, @useragent);
