-- NL_SaveDeliveryChangeCount(@newsletterdelivery_id, @obj_id, @contact_id): one more change a recipient of a delivery
-- made through one of the public forms (Utility.SaveDeliveryChangeCount).
INSERT OR IGNORE INTO NL_DELIVERY_CHANGECOUNT (fk_newsletterdelivery_id, fk_obj_id, fk_contact_id, changes)
VALUES (@newsletterdelivery_id, @obj_id, @contact_id, 0);
UPDATE NL_DELIVERY_CHANGECOUNT SET changes = changes + 1, last_change = CURRENT_TIMESTAMP
WHERE fk_newsletterdelivery_id = @newsletterdelivery_id AND fk_obj_id = @obj_id AND fk_contact_id = @contact_id;
