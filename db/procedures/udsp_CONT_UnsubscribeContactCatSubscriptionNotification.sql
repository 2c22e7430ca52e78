-- udsp_CONT_UnsubscribeContactCatSubscriptionNotification(@ContactNotificationRuleId, @FormId, @ContactId,
-- @UnsubscriptionCategoriesTopicIds, @UserId) (036 SubscriptionNotification): the topics the contact left on the form
-- are no more reported: their rows that no mail has been queued for are dropped.
DELETE FROM CONT_Data_ContactCatSubscriptionNotification
WHERE fk_contact_id = @ContactId AND fk_ContactNotificationRule_id = @ContactNotificationRuleId
    AND fk_NOTIFY_Data_NotificationDelivery_id IS NULL
    AND fk_categories_topics_id IN (SELECT CAST(value AS INT) FROM json_each('[' || @UnsubscriptionCategoriesTopicIds || ']'));
