using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Text;
using System.Web;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.ContentUpdate;
using File = System.IO.File;

namespace Renmenex.PublicForms.UI
{
    /// <summary>
    /// The page helper of the public forms: request values, newsletter delivery tracking (clicks,
    /// opens, changes), archive paths and the topic lists the confirmation mails show. Written from
    /// its callers in this part; database work goes through the contact part's connection.
    /// </summary>
    public class Utility
    {
        private static string ConnString { get { return Renmenex.ContentUpdate.Utility.ConnString; } }

        public string GetQueryString(string name, string defaultValue)
        {
            return UtilCommon.GetQueryString(name, defaultValue);
        }

        public string GetFormRequest(string name)
        {
            return GetFormRequest(name, "");
        }

        public string GetFormRequest(string name, string defaultValue)
        {
            HttpContext context = HttpContext.Current;
            if (context != null && context.Request.Form[name] != null) return context.Request.Form[name];
            return defaultValue;
        }

        /// <summary>A click from the editor's preview ("admin=1") is not counted.</summary>
        public static bool IsAdminClick(HttpRequest request)
        {
            return request.QueryString["admin"] == "1";
        }

        /// <summary>Key of the lookup row whose name is value, "0" when none (table and columns are the callers' constants).</summary>
        public string GetTableKeyByName(string table, string nameColumn, string keyColumn, string value)
        {
            object key = SqlHelper.ExecuteScalar(ConnString, CommandType.Text,
                "SELECT TOP 1 " + keyColumn + " FROM " + table + " WHERE " + nameColumn + " = @value", new SqlParameter("@value", value ?? ""));
            return key == null || key == DBNull.Value ? "0" : key.ToString();
        }

        public static void WriteEventLog(string text)
        {
            DevLog.Write("PublicForms", text);
        }

        public static string EditorReplaceUmlaut(string value)
        {
            return Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(value);
        }

        public static string EditorReplaceUmlaut(string value, bool isReverse)
        {
            return Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(value, isReverse);
        }

        // ---- newsletter delivery tracking

        /// <summary>A short URL's click: the device details are not kept (NL_DELIVERY_CLICKACTION has no place for them).</summary>
        public void SaveDeliveryClick(string deliveryId, string objId, string contactId, string objType, string target, int shortUrlId,
            string userAgent, string ip, string deviceModel, string deviceManufacturer, bool crawler)
        {
            SaveDeliveryClick(deliveryId, objId, contactId, objType, target, false);
        }

        public void SaveDeliveryClick(string deliveryId, string objId, string contactId, string objType, string target)
        {
            SaveDeliveryClick(deliveryId, objId, contactId, objType, target, false);
        }

        public void SaveDeliveryClick(string deliveryId, string objId, string contactId, string objType, string target, bool admin)
        {
            if (admin) return;
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "NL_SaveDeliveryClickAction",
                new SqlParameter("@contact_id", ToInt(contactId)), new SqlParameter("@obj_id", ToInt(objId)),
                new SqlParameter("@newsletterdelivery_id", ToInt(deliveryId)), new SqlParameter("@target", target ?? ""),
                new SqlParameter("@obj_type", ToInt(objType)));
        }

        /// <summary>Counts one change a contact made through a delivery's form (objId: the form's pseudo object, e.g. -10 address).</summary>
        public void SaveDeliveryChangeCount(string deliveryId, string objId, string contactId)
        {
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "NL_SaveDeliveryChangeCount",
                new SqlParameter("@newsletterdelivery_id", ToInt(deliveryId)), new SqlParameter("@obj_id", ToInt(objId)),
                new SqlParameter("@contact_id", ToInt(contactId)));
        }

        public void SaveDeliveryOpen(string deliveryContactId, string deliveryId, string contactId, string userAgent)
        {
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "NL_SaveDeliveryOpen",
                new SqlParameter("@deliverycontact_id", ToInt(deliveryContactId)), new SqlParameter("@newsletterdelivery_id", ToInt(deliveryId)),
                new SqlParameter("@contact_id", ToInt(contactId)), new SqlParameter("@useragent", userAgent ?? ""));
        }

        public void SaveNotificationDeliveryClick(int notificationDeliveryContactId, int shortUrlId, bool admin)
        {
            if (admin) return;
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text,
                "INSERT INTO NOTIFY_Data_NotificationDeliveryContactClick (fk_NOTIFY_Data_NotificationDeliveryContact_id, fk_NOTIFY_Data_ShortURL_id, ClickDate) VALUES (@ndc, @su, GETDATE())",
                new SqlParameter("@ndc", notificationDeliveryContactId), new SqlParameter("@su", shortUrlId));
        }

        /// <summary>A click of the contact on a link of a notification delivery (no short URL).</summary>
        public void SaveNotificationDeliveryClick(int notificationDeliveryId, int contactId)
        {
            int deliveryContactId = new Renmenex.Notification.DataAccess.Data.NotificationDeliveryContact(contactId, notificationDeliveryId).Id;
            if (deliveryContactId > 0) SaveNotificationDeliveryClick(deliveryContactId, 0, false);
        }

        public void SaveNotificationDeliveryOpen(int notificationDeliveryContactId, string userAgent, string ip, string deviceModel, string deviceManufacturer, bool crawler)
        {
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text,
                "INSERT INTO NOTIFY_Data_NotificationDeliveryContactOpen (fk_NOTIFY_Data_NotificationDeliveryContact_id, UserAgent, IP, DeviceModel, DeviceManufacturer, Crawler, OpenDate) VALUES (@ndc, @ua, @ip, @model, @manufacturer, @crawler, GETDATE())",
                new SqlParameter("@ndc", notificationDeliveryContactId), new SqlParameter("@ua", userAgent ?? ""), new SqlParameter("@ip", ip ?? ""),
                new SqlParameter("@model", deviceModel ?? ""), new SqlParameter("@manufacturer", deviceManufacturer ?? ""), new SqlParameter("@crawler", crawler));
        }

        /// <summary>The short URL su of a newsletter: id, redirect, fk_newsletterdelivery_id, fk_obj_id.</summary>
        public SqlDataReader GetShortURLInfo(string shortUrl)
        {
            return SqlHelper.ExecuteReader(ConnString, CommandType.Text,
                "SELECT id, redirect, fk_newsletterdelivery_id, fk_obj_id FROM NL_SHORTURL WHERE shorturl_id = @su", new SqlParameter("@su", shortUrl ?? ""));
        }

        /// <summary>The short URL su of the notification delivery the recipient row belongs to.</summary>
        public SqlDataReader GetNotificationShortUrl(string shortUrl, int notificationDeliveryContactId)
        {
            return SqlHelper.ExecuteReader(ConnString, CommandType.Text,
                "SELECT s.NOTIFY_Data_ShortURL_id, s.Redirect FROM NOTIFY_Data_ShortURL s INNER JOIN NOTIFY_Data_NotificationDeliveryContact c ON c.fk_NOTIFY_Data_NotificationDelivery_id = s.fk_NOTIFY_Data_NotificationDelivery_id WHERE s.ShortURL = @su AND c.NOTIFY_Data_NotificationDeliveryContact_id = @ndc",
                new SqlParameter("@su", shortUrl ?? ""), new SqlParameter("@ndc", notificationDeliveryContactId));
        }

        public int GetNLDeliveryObjID(string deliveryId)
        {
            object id = SqlHelper.ExecuteScalar(ConnString, CommandType.Text,
                "SELECT fk_obj_id FROM NL_DELIVERY WHERE delivery_id = @id", new SqlParameter("@id", ToInt(deliveryId)));
            return id == null || id == DBNull.Value ? 0 : Convert.ToInt32(id);
        }

        public int GetNotificationDeliveryObjID(string notificationDeliveryId)
        {
            object id = SqlHelper.ExecuteScalar(ConnString, CommandType.Text,
                "SELECT eMail_fk_obj_id_Template FROM NOTIFY_Data_NotificationDelivery WHERE NOTIFY_Data_NotificationDelivery_id = @id",
                new SqlParameter("@id", ToInt(notificationDeliveryId)));
            return id == null || id == DBNull.Value ? 0 : Convert.ToInt32(id);
        }

        // ---- archive of the deliveries (the folders 005's Delivery writes)

        /// <summary>Folder of the archived deliveries ([deliveryId].html): setting NLArchivPath, else mail\archive\ of the site.</summary>
        public static string GetDeliveryArchivePath(string deliveryId)
        {
            string path = Renmenex.ContentUpdate.Utility.GetSettingValue("NLArchivPath");
            if (string.IsNullOrEmpty(path)) path = HttpContext.Current.Request.PhysicalApplicationPath + "mail\\archive\\";
            return path;
        }

        /// <summary>Folder of the forwarded copies: setting NLAttachementPath, else mail\attachement\ of the site.</summary>
        public static string GetDeliveryArPhysical(string deliveryId)
        {
            string path = Renmenex.ContentUpdate.Utility.GetSettingValue("NLAttachementPath");
            if (string.IsNullOrEmpty(path)) path = HttpContext.Current.Request.PhysicalApplicationPath + "mail\\attachement\\";
            return path;
        }

        /// <summary>Public URL of the forwarded copies' folder (GetDeliveryArPhysical under the site); the request's port
        /// stays with its host.</summary>
        public static string GetDeliveryPublicArUrl(string protocol, string host, string deliveryId)
        {
            Uri url = HttpContext.Current.Request.Url;
            if (host == url.Host && !url.IsDefaultPort) host += ":" + url.Port;
            return protocol + "://" + host + VirtualPathUtility.ToAbsolute("~/mail/attachement/");
        }

        /// <summary>Writes the archived delivery as [file].html into the copies' folder, the intro text and salutation put in front of its body.</summary>
        public void BuildAttachement(string text, string salutation, string file, string archivePath, string physicalPath, string deliveryId, string encoding)
        {
            Encoding enc;
            try { enc = string.IsNullOrEmpty(encoding) ? Encoding.UTF8 : Encoding.GetEncoding(encoding); }
            catch (ArgumentException) { enc = Encoding.UTF8; }
            string html = File.ReadAllText(archivePath + deliveryId + ".html", enc);
            string intro = "<div>" + text + "</div><div>" + salutation + "</div>";
            int body = html.IndexOf("<body", StringComparison.OrdinalIgnoreCase);
            int bodyEnd = body < 0 ? -1 : html.IndexOf('>', body);
            html = bodyEnd < 0 ? intro + html : html.Insert(bodyEnd + 1, intro);
            Directory.CreateDirectory(physicalPath);
            File.WriteAllText(physicalPath + file + ".html", html, enc);
        }

        // ---- categories and topics

        /// <summary>All active category topics of a language: categories_topics_id, categories, topics, keyname ("category-topic").</summary>
        public static DataTable GetCategoriesTopicsList(int languageId)
        {
            return SqlHelper.ExecuteDataset(ConnString, CommandType.Text,
                "SELECT ct.categories_topics_id, c.categories, t.topics, c.categories + '-' + t.topics AS keyname FROM NL_CATEGORIES_TOPICS ct INNER JOIN NL_CATEGORIES c ON c.categories_id = ct.fk_categories_id AND c.fk_language_id = @lang INNER JOIN NL_TOPICS t ON t.topics_id = ct.fk_topics_id AND t.fk_language_id = @lang WHERE ct.status = 1",
                new SqlParameter("@lang", languageId)).Tables[0];
        }

        /// <summary>The topics of a subscription as mail text, one "category: topic" a line.</summary>
        public static string GetSubscriptionTopics(string contactId, string languageId, string catTopicIds, bool html, string formId)
        {
            var ids = new List<int>();
            foreach (string id in (catTopicIds ?? "").Split(','))
            {
                int value;
                if (int.TryParse(id.Trim(), out value)) ids.Add(value);
            }
            var lines = new StringBuilder();
            int lang;
            int.TryParse(languageId, out lang);
            foreach (DataRow row in GetCategoriesTopicsList(lang).Rows)
                if (ids.Contains(Convert.ToInt32(row["categories_topics_id"])))
                    AppendTopic(lines, row["categories"].ToString(), row["topics"].ToString(), null, html);
            return lines.ToString();
        }

        /// <summary>The topics of a subscription as mail text, from the rows the topic control chose (with their language, if any).</summary>
        public static string GetSubscriptionTopics(string contactId, string languageId, DataTable topics, bool html, string formId)
        {
            var lines = new StringBuilder();
            foreach (DataRow row in topics.Rows)
                AppendTopic(lines, row["categories"].ToString(), row["topics"].ToString(),
                    topics.Columns.Contains("languagename") ? row["languagename"].ToString() : null, html);
            return lines.ToString();
        }

        private static void AppendTopic(StringBuilder lines, string category, string topic, string language, bool html)
        {
            string line = category + ": " + topic + (string.IsNullOrEmpty(language) ? "" : " (" + language + ")");
            if (html) lines.Append(HttpUtility.HtmlEncode(line)).Append("<br />");
            else lines.AppendLine(line);
        }

        /// <summary>The rows of a topic table as an HTML list.</summary>
        public static string RenderList(DataTable table)
        {
            var list = new StringBuilder("<ul>");
            foreach (DataRow row in table.Rows)
            {
                string text = row["categories"] + " - " + row["topics"];
                if (table.Columns.Contains("languagename") && row["languagename"].ToString() != "") text += " (" + row["languagename"] + ")";
                list.Append("<li>").Append(HttpUtility.HtmlEncode(text)).Append("</li>");
            }
            return list.Append("</ul>").ToString();
        }

        /// <summary>Once the double opt-in is confirmed, the contact's pending topics become checked.</summary>
        public static void CheckedTopicWhenActiveUser(string contactId)
        {
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text,
                "UPDATE NL_CONTACT_CATEGORIES_TOPICS SET checked = 1, modified = GETDATE() WHERE fk_contact_id = @contact_id AND checked = 0",
                new SqlParameter("@contact_id", ToInt(contactId)));
        }

        // ---- lookups for the mail texts

        public static string GetLanguageNameById(string languageId)
        {
            object name = SqlHelper.ExecuteScalar(ConnString, CommandType.Text,
                "SELECT name FROM [LANGUAGE] WHERE language_id = @id", new SqlParameter("@id", ToInt(languageId)));
            return name == null ? "" : name.ToString();
        }

        public static string GetCountryById(string countryCode, string languageId)
        {
            object name = SqlHelper.ExecuteScalar(ConnString, CommandType.Text,
                "SELECT TOP 1 country FROM NL_COUNTRY WHERE (country_code = @code OR CAST(country_id AS NVARCHAR(10)) = @code) ORDER BY CASE WHEN fk_language_id = @lang THEN 0 ELSE 1 END",
                new SqlParameter("@code", countryCode ?? ""), new SqlParameter("@lang", ToInt(languageId)));
            return name == null ? countryCode : name.ToString();
        }

        /// <summary>Culture name of a CU language (0 de-DE, 1 fr-FR, 2 it-IT, 3 en-US, 4 es-ES).</summary>
        public static string GetLanguageCulture(int languageId)
        {
            switch (languageId)
            {
                case 1: return "fr-FR";
                case 2: return "it-IT";
                case 3: return "en-US";
                case 4: return "es-ES";
                default: return "de-DE";
            }
        }

        /// <summary>The links of a link list (its containers' Link and Text fields) as a footer line.</summary>
        public static string BuildFooterNavLink(ObjectSet linkList)
        {
            var links = new List<string>();
            if (linkList != null)
                foreach (Container container in linkList.Containers)
                    links.Add("<a href=\"" + container.Fields["Link"].Value + "\">" + container.Fields["Text"].Value + "</a>");
            return string.Join(" | ", links.ToArray());
        }

        /// <summary>The form's fields with the contact's values, one "label: value" a line (the extra data of a form, NL_FORMULARFILEDSVALUE).</summary>
        public string GetContactData(Renmenex.Contact.Contact contact, int formId, string languageId)
        {
            var data = new StringBuilder();
            using (SqlDataReader r = SqlHelper.ExecuteReader(ConnString, CommandType.Text,
                "SELECT f.fieldname, v.value FROM NL_FORMULARFIELDS f INNER JOIN NL_FORMULARFILEDSVALUE v ON v.fk_formularfield_id = f.formularfield_id WHERE f.fk_formularID = @form AND v.fk_contact_id = @contact",
                new SqlParameter("@form", formId), new SqlParameter("@contact", ToInt(contact.ContactID))))
            {
                while (r.Read()) data.AppendLine(r["fieldname"] + ": " + r["value"]);
            }
            return data.ToString();
        }

        private static int ToInt(string value)
        {
            int result;
            int.TryParse(value, out result);
            return result;
        }
    }

    public static class UtilityExtensions
    {
        public static bool IsTrue(this string value)
        {
            return UtilCommon.IsTrue(value);
        }

        /// <summary>The link of a CU object id (UtilCommon.GetLinkInfo).</summary>
        public static string GetLinkInfo(this int objLinkId, ref string description, bool preview, bool isMail)
        {
            return UtilCommon.GetLinkInfo(objLinkId, ref description, preview, isMail);
        }

        /// <summary>A matrix question's cell: the answer's radio button, posted as its row question's "Answer-" group.</summary>
        public static string SurveyAnswerField(this Answer answer, bool disableInput, bool required)
        {
            int questionId = answer.Parent != null ? answer.Parent.Id : answer.ParentId;
            return "<input type=\"radio\" name=\"Answer-" + questionId + "\" id=\"cu" + answer.Id + "\" value=\"" + answer.Id + "\""
                + (answer.CheckSurveyAnswer() ? " checked=\"checked\"" : "") + (disableInput ? " disabled=\"disabled\"" : "")
                + (required ? " class=\"mandatorySurveyRadioButton\"" : "") + " />";
        }

        public static string RenderList(this DataTable table)
        {
            return Utility.RenderList(table);
        }

        public static string EditorReplaceUmlaut(this string value)
        {
            return Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(value);
        }

        public static string EditorReplaceUmlaut(this string value, bool isReverse)
        {
            return Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(value, isReverse);
        }
    }

    /// <summary>The public forms' name for the contact part's Address (with the members the forms call).</summary>
    public class Address : Renmenex.Contact.Address
    {
        public new string GetOptInMode(int form)
        {
            return Renmenex.Contact.Address.GetOptInMode(form);
        }
    }

    /// <summary>Finds the controls of a type anywhere below a control collection.</summary>
    public static class GetControlListExt
    {
        public static List<T> GetControlList<T>(System.Web.UI.ControlCollection controls) where T : System.Web.UI.Control
        {
            var found = new List<T>();
            foreach (System.Web.UI.Control control in controls)
            {
                if (control is T) found.Add((T)control);
                found.AddRange(GetControlList<T>(control.Controls));
            }
            return found;
        }
    }

    /// <summary>The contact status a link's contact must have to read its pages (3 active).</summary>
    public static class Permission
    {
        public const int read = 3;
    }

    /// <summary>NL_FORM_FORMFIELD.overwrite: whether a form field overwrites a value the contact has already.</summary>
    public enum FormfieldOverwriteType
    {
        NotOverwriteExistOnly = 0,
        OverwriteExistOrNot = 1
    }

    /// <summary>The form type of a subscription row (036's RuleFormType).</summary>
    public enum FormCatType
    {
        NlReg = Renmenex.Contact.RuleFormType.Registration
    }

    /// <summary>The notification types and audits of a subscription, as 036's rule form types and rule actions.</summary>
    public class Enums
    {
        public class SubscriptionNotification
        {
            public enum NotificationType
            {
                StandardRegistration = Renmenex.Contact.RuleFormType.Registration,
                UpdateSubscription = Renmenex.Contact.RuleFormType.Profile
            }

            public enum NotificationAudit
            {
                StandardSubscription = Renmenex.Contact.RuleAction.RegistrationSubscription,
                UpdateSubscription = Renmenex.Contact.RuleAction.Subscription
            }
        }
    }
}
