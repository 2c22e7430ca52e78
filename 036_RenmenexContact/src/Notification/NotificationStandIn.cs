// Stand-in for the notification service library (Renmenex.Notification), which is not part of this
// checkout: the notification server is a separate host program that can't be had here. Only the
// members SubscriptionNotification calls. The deliveries are queued in the database by
// udsp_CONT_InsertNotificationDeliveries; the data classes read and write the same NOTIFY_ tables;
// waking the server only leaves a trace line, since no server runs.
using System.Data.SqlClient;

namespace Renmenex.Notification.Enum
{
    public enum BaseNotificationService { Contact = 1 }
}

namespace Renmenex.Notification.Service
{
    public enum ContactNotificationRuleTypeEnum { Subscription = 1 }
    public enum FormTypeEnum { Form = 1 }
    public enum FormOptInEnum { Double = 2 }
    public enum NotificationDeliveryStatusEnum { InPreparation = 1 }
    public enum NotificationDeliveryTypeEnum { Email = 1 }
    public enum ContactDeliveryStatusEnum { Waiting = 1 }
    public enum ContactDeliveryTypeEnum { Sender = 1 }
    public enum MailFormatEnum { HTML = 1 }
    public enum ObjClassTypeEnum { Web = 1 }

    public static class Client
    {
        /// <summary>Would wake the notification server for this database owner; no server runs here.</summary>
        public static void CallNotificationServer(string dbOwner, Renmenex.Notification.Enum.BaseNotificationService service)
        {
            System.Diagnostics.Trace.WriteLine("notification server not available: " + dbOwner + " " + service);
        }
    }
}

namespace Renmenex.Notification.DataAccess.Data
{
    /// <summary>The recipient row of a delivery; Id is 0 when the contact is no recipient of it.</summary>
    public class NotificationDeliveryContact
    {
        public int Id { get; set; }

        public NotificationDeliveryContact(int contactId, int deliveryId)
        {
            string id = Renmenex.Contact.DB.ExecuteScalar("SELECT NOTIFY_Data_NotificationDeliveryContact_id FROM NOTIFY_Data_NotificationDeliveryContact WHERE fk_contact_id = @ContactId AND fk_NOTIFY_Data_NotificationDelivery_id = @DeliveryId",
                new SqlParameter("@ContactId", contactId), new SqlParameter("@DeliveryId", deliveryId));
            int value;
            Id = int.TryParse(id, out value) ? value : 0;
        }
    }

    public class NotificationDeliveryContactPlaceholder
    {
        public int DataNotificationDeliveryContactId { get; set; }
        public string PlaceholderName { get; set; }
        public string PlaceholderValue { get; set; }

        public void Save()
        {
            Renmenex.Contact.DB.ExecuteNonQuery("INSERT INTO NOTIFY_Data_NotificationDeliveryContactPlaceholder (fk_NOTIFY_Data_NotificationDeliveryContact_id, PlaceholderName, PlaceholderValue) VALUES (@ContactId, @Name, @Value)",
                new SqlParameter("@ContactId", DataNotificationDeliveryContactId), new SqlParameter("@Name", PlaceholderName), new SqlParameter("@Value", PlaceholderValue));
        }
    }
}
