-- udsp_CONT_GetCategoriesTopicsInRule(@ContactNotificationRuleId, @RuleActionType) (036
-- SubscriptionNotification.GetCategoriesTopicsInRule): the category topics the rule reports for that action.
SELECT fk_categories_topics_id AS CategoriesTopicsId FROM CONT_Data_ContactNotificationRuleCategoriesTopics
WHERE fk_ContactNotificationRule_id = @ContactNotificationRuleId AND fk_RuleAction_id = @RuleActionType;
