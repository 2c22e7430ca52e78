-- udsp_CONT_GetContactNotificationRule(@FormId, @FormType) (036 SubscriptionNotification.GetContactNotificationRule):
-- the active notification rule of the form, under the names of ContactNotificationRuleDto; no row, no mail.
SELECT CONT_Data_ContactNotificationRule_id AS ContactNotificationRuleId,
    fk_NOTIFY_Base_NotificationService_id AS NotificationServiceId, fk_NOTIFY_Code_NotificationOrigin_id AS NotificationOriginId,
    fk_ContactNotificationRuleType_id AS ContactNotificationRuleTypeId, fk_obj_id_EMailTemplate AS ObjIdEMailTemplate,
    COALESCE(EMailSenderAddress, '') AS EMailSenderAddress, COALESCE(EMailSubject, '') AS EMailSubject
FROM CONT_Data_ContactNotificationRule WHERE fk_form_id = @FormId AND fk_FormType_id = @FormType AND status = 1;
