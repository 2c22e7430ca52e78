-- udsp_CONT_InsertNotificationDeliveries (036 SubscriptionNotification.InsertNotificationDeliveries, the parameters of
-- MakeDeliveriesParameters and @ContactId, @UserId): queues one e-mail delivery with the contact as its recipient
-- for the notification server; the new delivery's id goes back in OUTPUT @NOTIFY_Data_NotificationDelivery_Id.
INSERT INTO NOTIFY_Data_NotificationDelivery (fk_NOTIFY_Base_NotificationService_id, fk_NOTIFY_Code_NotificationOrigin_id,
    fk_language_id, fk_NOTIFY_Code_DeliveryState_id, fk_NOTIFY_Code_DeliveryType_id, UID_CreateDelivery,
    eMail_fk_obj_id_Template, eMail_SenderAddress, eMail_Subject, eMail_HTML, eMail_PlainText)
VALUES (@fk_NOTIFY_Base_NotificationService_id, @fk_NOTIFY_Code_NotificationOrigin_id, @fk_language_id,
    @fk_NOTIFY_Code_DeliveryState_id, @fk_NOTIFY_Code_DeliveryType_id, @UID_CreateDelivery, @eMail_fk_obj_id_Template,
    @eMail_SenderAddress, @eMail_Subject, @eMail_HTML, @eMail_PlainText);
INSERT INTO NOTIFY_Data_NotificationDeliveryContact (fk_NOTIFY_Data_NotificationDelivery_id, fk_contact_id, Salutation,
    Firstname, LastName, Mobile, eMail, fk_NOTIFY_Code_DeliveryContactState_id, fk_NOTIFY_Code_DeliveryContactType_id, fk_MailFormat)
SELECT MAX(NOTIFY_Data_NotificationDelivery_id), @ContactId, @Salutation, @Firstname, @LastName, @Mobile, @eMail,
    @fk_NOTIFY_Code_DeliveryContactState_id, @fk_NOTIFY_Code_DeliveryContactType_id, @fk_MailFormat FROM NOTIFY_Data_NotificationDelivery;
SELECT fk_NOTIFY_Data_NotificationDelivery_id AS [@NOTIFY_Data_NotificationDelivery_Id] FROM NOTIFY_Data_NotificationDeliveryContact
WHERE NOTIFY_Data_NotificationDeliveryContact_id = last_insert_rowid();
