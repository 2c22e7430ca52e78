-- udsp_CONT_UpdateContactCatSubscriptionNotification_DeliveryId(@ContactNotificationRuleId, @FormId, @ContactId,
-- @NotificationDeliveryId, @UserId) (036 SubscriptionNotification): the confirmed waiting rows of the contact now
-- have their mail queued in that delivery.
UPDATE CONT_Data_ContactCatSubscriptionNotification SET fk_NOTIFY_Data_NotificationDelivery_id = @NotificationDeliveryId
WHERE fk_contact_id = @ContactId AND fk_ContactNotificationRule_id = @ContactNotificationRuleId AND fk_form_id = @FormId
    AND Confirmed = 1 AND fk_NOTIFY_Data_NotificationDelivery_id IS NULL;
