-- NL_InsertDelivery(@obj_id, @newsletterdelivery_id, @user_id, @language_id, @newsletter_id, @titel, @status, @type, @delivery_id OUTPUT)
-- 005 Delivery.InsertDelivery (task SendNewsletter): a delivery of the newsletter
-- (@newsletterdelivery_id 0) or of one of its news (the delivery's id), test 1 for a test delivery (type 0).
INSERT INTO NL_DELIVERY (newsletterdelivery_id, newsletter_id, fk_obj_id, fk_language_id, status, titel, user_id, test)
    VALUES (COALESCE(@newsletterdelivery_id, 0), @newsletter_id, @obj_id, COALESCE(@language_id, 0), COALESCE(@status, 0), @titel, @user_id,
            CASE WHEN @type = 0 THEN 1 WHEN @type = -1 THEN -1 ELSE 0 END);
SELECT last_insert_rowid() AS [@delivery_id];
