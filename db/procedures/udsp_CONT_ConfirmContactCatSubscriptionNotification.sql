-- udsp_CONT_ConfirmContactCatSubscriptionNotification(@ContactId) (036 SubscriptionNotification
-- .ConfirmContactSubscriptionNotification, the double opt-in link): subscribes the contact to the topics that wait for
-- the confirmation and returns the form whose rule then queues the mail (nothing when none waits).
SELECT fk_form_id AS FormId FROM CONT_Data_ContactCatSubscriptionNotification
WHERE fk_contact_id = @ContactId AND Confirmed = 0 ORDER BY CONT_Data_ContactCatSubscriptionNotification_id DESC LIMIT 1;
UPDATE NL_CONTACT_CATEGORIES_TOPICS SET checked = 1, modified = CURRENT_TIMESTAMP
WHERE fk_contact_id = @ContactId AND fk_categories_topics_id IN
    (SELECT fk_categories_topics_id FROM CONT_Data_ContactCatSubscriptionNotification WHERE fk_contact_id = @ContactId AND Confirmed = 0);
UPDATE CONT_Data_ContactCatSubscriptionNotification SET Confirmed = 1 WHERE fk_contact_id = @ContactId AND Confirmed = 0;
