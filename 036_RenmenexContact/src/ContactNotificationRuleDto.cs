/*
 * Carries the settings of one contact notification rule: service, origin and rule type ids, an
 * e-mail template id, and the sender address and subject.
 */
namespace Renmenex.Contact
{
    public class ContactNotificationRuleDto
    {
        public int ContactNotificationRuleId { get; set; }
        public int NotificationServiceId { get; set; }
        public int NotificationOriginId { get; set; }
        public int ContactNotificationRuleTypeId { get; set; }
        public int ObjIdEMailTemplate { get; set; }
        public string EMailSenderAddress { get; set; }
        public string EMailSubject { get; set; }
   }
}
