-- udsp_CONT_InsertContactCatSubscriptionNotification(@ContactNotificationRuleId, @FormId, @ContactId, @CategoriesTopicIds,
-- @RuleActionId, @FormTypeId, @DoubleOptIn, @UserId) (036 SubscriptionNotification): one waiting row per category
-- topic of the comma-separated list; with double opt-in it waits for the confirmation.
INSERT INTO CONT_Data_ContactCatSubscriptionNotification (fk_contact_id, fk_categories_topics_id, fk_form_id, fk_FormType_id,
    fk_ContactNotificationRule_id, fk_RuleAction_id, DoubleOptIn, Confirmed)
SELECT @ContactId, CAST(value AS INT), @FormId, @FormTypeId, @ContactNotificationRuleId, @RuleActionId, COALESCE(@DoubleOptIn, 0),
    CASE WHEN COALESCE(@DoubleOptIn, 0) = 1 THEN 0 ELSE 1 END
FROM json_each('[' || @CategoriesTopicIds || ']');
