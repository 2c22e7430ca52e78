// Stand-in for the members of the notification service library (Renmenex.Notification, not part of
// this checkout: see 036's NotificationStandIn.cs) that the public archive page calls. The mail of
// a delivery is read from the same NOTIFY_ tables the contact part queues it in.
using System.Data;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Notification.Service
{
    public static class Utility
    {
        /// <summary>The HTML mail of a delivery's recipient, its placeholders ([Name]) filled from the recipient's rows.</summary>
        public static string BuildEmailBody(int notificationDeliveryContactId)
        {
            string conn = Renmenex.ContentUpdate.Utility.ConnString;
            object html = SqlHelper.ExecuteScalar(conn, CommandType.Text,
                "SELECT d.eMail_HTML FROM NOTIFY_Data_NotificationDelivery d INNER JOIN NOTIFY_Data_NotificationDeliveryContact c ON c.fk_NOTIFY_Data_NotificationDelivery_id = d.NOTIFY_Data_NotificationDelivery_id WHERE c.NOTIFY_Data_NotificationDeliveryContact_id = @id",
                new SqlParameter("@id", notificationDeliveryContactId));
            string body = html == null ? "" : html.ToString();
            using (SqlDataReader r = SqlHelper.ExecuteReader(conn, CommandType.Text,
                "SELECT PlaceholderName, PlaceholderValue FROM NOTIFY_Data_NotificationDeliveryContactPlaceholder WHERE fk_NOTIFY_Data_NotificationDeliveryContact_id = @id",
                new SqlParameter("@id", notificationDeliveryContactId)))
            {
                while (r.Read()) body = body.Replace("[" + r["PlaceholderName"] + "]", r["PlaceholderValue"].ToString());
            }
            return body;
        }
    }
}

namespace Renmenex.Notification.Helper
{
    public static class SettingHelper
    {
        /// <summary>A setting of the installation (CU_SETTINGS), else the default.</summary>
        public static string GetSetting(string key, string defaultValue)
        {
            string value = Renmenex.ContentUpdate.Utility.GetSettingValue(key);
            return string.IsNullOrEmpty(value) ? defaultValue : value;
        }
    }
}
