/*
 * Records which newsletter topics a contact subscribes to or drops through a form's notification
 * rule, and queues a notification email for the subscriptions. RegisterSubscriptionForContactForm
 * resolves the form and its opt-in mode and saves the topics.
 * InsertContactCategorySubscriptionNotification then splits the selection into subscribe and
 * unsubscribe sets against the rule's topics. Without double opt-in, InsertNotificationDeliveries
 * runs at once; with it, ConfirmContactSubscriptionNotification triggers it later.
 * InsertNotificationDeliveries renders HTML and plain-text bodies from a template page fetched
 * over HTTP, stores the delivery, writes its id back onto the subscription rows and signals the
 * notification server. The email body is post-processed for topic-conditional sections, archive
 * links and contact placeholders, and archive links write a static HTML file on first use.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;

using Renmenex.ContentUpdate;
using Renmenex.Utility;
using System.Data.SqlClient;
using System.Data;
using Renmenex.Notification.Service;

namespace Renmenex.Contact
{
    /// <summary>
    /// Holds no fields. Every member is static, so each call works only from its arguments, the
    /// database, content objects, files and, in the archive-link path, the current HTTP request.
    /// </summary>
    public class SubscriptionNotification
    {
        #region  //=========  foreground action  =========
        /// <summary>
        /// Inserts contact category topics Subscription into NotificationDelivery table, with doubleOptIn's value update contact category topic table
        /// </summary>
        /// <param name="formId"></param>
        /// <param name="contactId"></param>
        /// <param name="categoryTopicIds"></param>
        /// <param name="doubleOptIn"></param>
        /// <returns>has subscription</returns>
        public static bool InsertContactCategorySubscriptionNotification(int formId, int contactId,
            List<int> categoryTopicIds, bool doubleOptIn, int formType, int ruleAction,
            List<int> insertedCategoryTopicIds)
        {
            // Becomes true only when subscription rows are written. Unsubscribing alone leaves it
            // false, so InsertSubscriptionNotification creates no delivery for a change that only
            // removes topics.
            bool success = false;

            // The rule is looked up before any argument is checked. A null result means no rule
            // row exists or the lookup threw, and in that case nothing below runs.
            ContactNotificationRuleDto dto = GetContactNotificationRule(formId, formType);
            // formId may be 0, which GetFormId returns when the form object cannot be resolved.
            // The contact id must be positive, and the selection must be non-empty for anything to
            // happen, including unsubscribing.
            if (formId >= 0 && contactId > 0 && dto != null 
             && dto.ContactNotificationRuleId > 0
             && categoryTopicIds != null && categoryTopicIds.Any())
            {
                // This list is never null. It is empty when the rule has no topics or the read
                // failed, and an empty list filters every selected topic out of both sets below.
                // Example: selected {3,5,7}, rule {3,5}, previously stored {5,9}. Subscribe gives
                // {3}, because 7 is not in the rule and 5 is already stored. Unsubscribe gives
                // {9}.
                List<int> categoriesTopicsInRule = GetCategoriesTopicsInRule(dto.ContactNotificationRuleId, ruleAction);

                //get subscription category topics by notification rule's category topic intersect the ones inserted or edited
                List<int> subscriptionTopicsInRule = GetSubscriptionCategoriesTopicsInRule(
                    categoryTopicIds, categoriesTopicsInRule, insertedCategoryTopicIds);
                //get unsubscription category topics by notification rule's category topic intersect the ones inserted or edited
                List<int> unsubscriptionTopicsInRule = GetUnsubscriptionCategoriesTopicsInRule(
                    categoryTopicIds, categoriesTopicsInRule, insertedCategoryTopicIds);

                // Rows are inserted only for topics that are new to the contact and covered by the
                // rule.
                if (subscriptionTopicsInRule != null && subscriptionTopicsInRule.Any())
                {
                    // params to insert data
                    List<SqlParameter> sqlParams = MakeContactCategorySubscriptionNotificationParameters(formId, formType,
                        ruleAction, contactId, subscriptionTopicsInRule, doubleOptIn, dto.ContactNotificationRuleId);

                    // The contact doubles as the acting user. Every procedure call in this class
                    // passes the contact id as @UserId.
                    sqlParams.Add(new SqlParameter()
                    {
                        ParameterName = "@UserId",
                        SqlDbType = SqlDbType.Int,
                        Value = contactId
                    });
                    // Runs outside any try block, so a database error here propagates to the
                    // caller, and the unsubscribe step below is then skipped.
                    DB.ExecuteNonQuerySP("udsp_CONT_InsertContactCatSubscriptionNotification", sqlParams.ToArray());

                    success = true;
                }

                // Runs whether or not any subscription was inserted. The method itself does
                // nothing for an empty list.
                UnsubscribeContactCategorySubscriptionNotification(dto.ContactNotificationRuleId, formId, contactId,
                    unsubscriptionTopicsInRule);
            }

            return success;
        }

        /// <summary>
        /// Does nothing when the list is null or empty. Database errors are logged and swallowed,
        /// so callers cannot tell whether the unsubscribe happened.
        /// </summary>
        public static void UnsubscribeContactCategorySubscriptionNotification(int contactNotificationRuleId, int formId, int contactId,
            List<int> unsubscriptionCategoriesTopicIds)
        {
            if (unsubscriptionCategoriesTopicIds != null && unsubscriptionCategoriesTopicIds.Any())
            {
                try
                {
                    // The ids travel as one comma-separated string, so {9,12} becomes "9,12". The
                    // parameter has no SqlDbType set, so its type is inferred from the string
                    // value.
                    var ids = string.Join(",", unsubscriptionCategoriesTopicIds.Select(id => id.ToString()).ToArray());
                    List<SqlParameter> sqlparams = new List<SqlParameter>();
                    sqlparams.Add(new SqlParameter(){ParameterName = "@ContactNotificationRuleId", SqlDbType = SqlDbType.Int, Value = contactNotificationRuleId});
                    sqlparams.Add(new SqlParameter(){ParameterName = "@FormId", SqlDbType = SqlDbType.Int, Value = formId});
                    sqlparams.Add(new SqlParameter(){ParameterName = "@ContactId", SqlDbType = SqlDbType.Int, Value = contactId});
                    sqlparams.Add(new SqlParameter(){ParameterName = "@UnsubscriptionCategoriesTopicIds", Value = ids});
                    sqlparams.Add(new SqlParameter()
                    {
                        ParameterName = "@UserId",
                        SqlDbType = SqlDbType.Int,
                        Value = contactId
                    });
                    DB.ExecuteNonQuerySP("udsp_CONT_UnsubscribeContactCatSubscriptionNotification", sqlparams.ToArray());
                }
                catch (Exception ex)
                {
                    // Only the exception message is logged, not the stack trace.
                    DevLog.Write("SubscriptionNotification", "SubscriptionNotification", "UnsubscribeContactCategorySubscriptionNotification", ex.Message);
                }
            }
        }

        ///<summary>When insert notification delivery failed: call update notificationDeliveryId = 0
        /// Update notificationDeliveryId in table NL_CONT_CategoriesTopicsContactSubscribe
        /// notificationDeliveryId = 0: don't create delivery can update later still same transaction but may be another thread. 
        /// When click doubleOptIn's link then update immediately but notificationDeliveryId = 0 notificationDeliveryId >0.
        /// </summary>
        /// <param name="formId"></param>
        /// <param name="contactId"></param>
        /// <param name="notificationDeliveryId"></param>
        public static void UpdateContactCategorySubscriptionNotificationDeliveryId(int formId, int formType, int contactId, int notificationDeliveryId)
        {
            // Re-resolves the rule from form and type and silently does nothing when no rule is
            // found. The rule, form and contact together select the subscription rows whose
            // delivery id is set. Unlike the unsubscribe path, errors here are not caught.
            ContactNotificationRuleDto dto = GetContactNotificationRule(formId, formType);
            if (dto != null)
            {
                List<SqlParameter> sqlParams = new List<SqlParameter>();
                sqlParams.Add(new SqlParameter() { ParameterName = "@ContactNotificationRuleId", SqlDbType = SqlDbType.Int, Value = dto.ContactNotificationRuleId });
                sqlParams.Add(new SqlParameter() { ParameterName = "@FormId", SqlDbType = SqlDbType.Int, Value = formId });
                sqlParams.Add(new SqlParameter() { ParameterName = "@ContactId", SqlDbType = SqlDbType.Int, Value = contactId });
                sqlParams.Add(new SqlParameter() { ParameterName = "@NotificationDeliveryId", SqlDbType = SqlDbType.Int, Value = notificationDeliveryId });
                sqlParams.Add(new SqlParameter()
                {
                    ParameterName = "@UserId",
                    SqlDbType = SqlDbType.Int,
                    Value = contactId
                });
                // InsertNotificationDeliveries calls this with whatever id the insert returned,
                // including 0 when no id came back.
                DB.ExecuteNonQuerySP("udsp_CONT_UpdateContactCatSubscriptionNotification_DeliveryId", sqlParams.ToArray());
            }
        }

        /// <summary>
        /// Entry point for a confirmed double opt-in. No delivery is created unless the
        /// confirmation procedure returns a positive id.
        /// </summary>
        public static void ConfirmContactSubscriptionNotification(int contactId)
        {
            // The returned value is passed below as the formId argument of
            // InsertNotificationDeliveries, with the Subscription rule type as formType, so the
            // rule lookup there uses these two values.
            int notificationDeliveryId = ConfirmContactCategorySubscription(contactId);

            if (notificationDeliveryId > 0)
            {
                // Reloads the contact only to read its language. A non-numeric language gives 0.
                int languageId = GetContactLanguage(contactId);
                InsertNotificationDeliveries(notificationDeliveryId, (int)ContactNotificationRuleTypeEnum.Subscription,
                    contactId, languageId);
            }
        }

        /// <summary>
        /// Wraps the confirmation procedure and converts its scalar result into an id.
        /// </summary>
        private static int ConfirmContactCategorySubscription(int contactId)
        {
            SqlParameter[] sqlParams = new SqlParameter[1];
            sqlParams[0] = new SqlParameter("@ContactId", SqlDbType.Int);
            sqlParams[0].Value = contactId;

            object o = DB.ExecuteScalarSP("udsp_CONT_ConfirmContactCatSubscriptionNotification", sqlParams);
            // A DBNull result gives 0. Convert.ToInt32 also maps a null reference to 0, so "no
            // row" and "NULL" both mean nothing to send.
            int notificationDeliveryId = Convert.IsDBNull(o) ? 0 : Convert.ToInt32(o);

            return notificationDeliveryId;
        }

        /// <summary>
        /// int.TryParse leaves x at 0 when LanguageID is empty or not numeric, so 0 is returned as
        /// the fallback language.
        /// </summary>
        private static int GetContactLanguage(int contactId)
        {
            int x = 0;
            Contact con = new Contact();
            con.Load(contactId.ToString());
            int.TryParse(con.LanguageID, out x);
            return x;
        }
        #endregion

        #region //====== backgournd action ======

        /// <summary>
        /// Builds and stores one email delivery for the contact under the form's rule, then links
        /// it back and signals the notification server. The steps must run in this order: the
        /// delivery id exists only after the procedure call, and both the back-link and the
        /// placeholder need it. Returns 0 when no rule exists. Building the parameters already
        /// fetches both email bodies over HTTP.
        /// </summary>
        public static int InsertNotificationDeliveries(int formId, int formType, int contactId, int languageId)
        {
            ContactNotificationRuleDto dto = GetContactNotificationRule(formId, formType);
            if (dto != null)
            {
                // MakeDeliveriesParameters leaves out the contact, user and output parameters, so
                // they are added here.
                List<SqlParameter> sqlParams = MakeDeliveriesParameters(dto, contactId, languageId, formId);
                
                sqlParams.Add(new SqlParameter()
                {
                    ParameterName = "@ContactId",
                    SqlDbType = SqlDbType.Int,
                    Value = contactId
                });
                sqlParams.Add(new SqlParameter()
                {
                    ParameterName = "@UserId",
                    SqlDbType = SqlDbType.Int,
                    Value = contactId
                });
                // The procedure writes the new delivery id into this output parameter. The initial
                // 0 is only the outgoing value.
                SqlParameter dataNotificationDeliveryIdParam = new SqlParameter()
                            {
                                ParameterName = "@NOTIFY_Data_NotificationDelivery_Id",
                                SqlDbType = SqlDbType.Int,
                                Value = 0,
                                Direction = ParameterDirection.Output
                            };
                sqlParams.Add(dataNotificationDeliveryIdParam);

                DB.ExecuteNonQuerySP("udsp_CONT_InsertNotificationDeliveries", sqlParams.ToArray());
                // A DBNull output is turned into 0, and that 0 is still written back to the
                // subscription rows and returned.
                int dataNotificationDeliveryId = Convert.IsDBNull(dataNotificationDeliveryIdParam.Value) ? 0 : Convert.ToInt32(dataNotificationDeliveryIdParam.Value);
                UpdateContactCategorySubscriptionNotificationDeliveryId(formId, formType, contactId, dataNotificationDeliveryId);
                // The placeholder is saved only when a delivery-contact row for this contact and
                // delivery can be loaded.
                InsertContactPlaceholder(contactId, dataNotificationDeliveryId);
                // Comes last, after the delivery, its back-link and placeholder are stored. It
                // passes the DBOwner setting and the Contact notification service.
                Renmenex.Notification.Service.Client.CallNotificationServer(Renmenex.ContentUpdate.Utility.GetSettingValue("DBOwner"), Renmenex.Notification.Enum.BaseNotificationService.Contact);
                return dataNotificationDeliveryId;
            }

            return 0;
        }

        /// <summary>
        /// Inserts contact category topics Subscription into NotificationDelivery table, with doubleOptIn's value update contact category topic table
        /// </summary>
        /// <param name="formId"></param>
        /// <param name="contactId"></param>
        /// <param name="categoryTopicIds"></param>
        /// <param name="doubleOptIn"></param>
        public static void InsertSubscriptionNotification(int formId, int contactId, List<int> categoryTopicIds,
            bool doubleOptIn, int formType, int ruleAction, int languageId, List<int> insertedCategoryTopicIds)
        {
            // Writes the subscription rows with the given opt-in flag. A delivery is queued only
            // if rows were actually inserted for new topics.
            bool success = InsertContactCategorySubscriptionNotification(formId, contactId, categoryTopicIds, doubleOptIn,
                formType, ruleAction, insertedCategoryTopicIds);

            if (success)
                InsertNotificationDeliveries(formId, formType, contactId, languageId);
        }

        /// <summary>
        /// Reads the topic ids the rule covers for the given action type. On any error the
        /// exception is logged and the ids read so far are returned, which is an empty list if the
        /// failure came before the first row.
        /// </summary>
        public static List<int> GetCategoriesTopicsInRule(int contactNotificationRuleId, int ruleAction)
        {
            List<int> categoriesTopicsInRule = new List<int>();
            try
            {
                SqlParameter[] sqlParams = new SqlParameter[2];
                sqlParams[0] = new SqlParameter("@ContactNotificationRuleId", SqlDbType.Int);
                sqlParams[0].Value = contactNotificationRuleId;
                sqlParams[1] = new SqlParameter("@RuleActionType", SqlDbType.Int);
                sqlParams[1].Value = ruleAction;

                using (SqlDataReader reader = DB.GetReader("udsp_CONT_GetCategoriesTopicsInRule", sqlParams))
                {
                    while (reader.Read())
                    {
                        // Expects a non-null int column named CategoriesTopicsId. A NULL there
                        // throws and ends the read.
                        int categoriesTopicsId = reader.GetInt32(reader.GetOrdinal("CategoriesTopicsId"));
                        categoriesTopicsInRule.Add(categoriesTopicsId);
                    }
                }
            }
            catch (Exception ex)
            {
                DevLog.Write("SubscriptionNotification", "SubscriptionNotification", "GetCategoriesTopicsInRule", ex.Message);
            }

            return categoriesTopicsInRule;
        }
        #endregion

        #region // Methods - Public Static Used By Other Projects

        ///<summary>
        ///Call subscription without double opt in confirm
        ///</summary>
        public static void RegisterSubscriptionForContactForm(Contact contact, List<int> categoryTopicIds)
        {
            // Takes the form object id from the "Form_id" query-string value. Outside an HTTP
            // request it stays empty. A missing key gives null, and both cases later resolve to
            // form id 0.
            string formObjectId = string.Empty;
            if (HttpContext.Current != null)
            {
                formObjectId = HttpContext.Current.Request.QueryString["Form_id"];
            }

            RegisterSubscriptionForContactForm(contact, categoryTopicIds, formObjectId);
        }

        ///<summary>
        ///Call subscription without double opt in confirm
        ///</summary>
        ///<param name="formObjectId">Object id of form object</param>
        public static void RegisterSubscriptionForContactForm(Contact contact, List<int> categoryTopicIds, string formObjectId)
        {
            // Nothing happens unless the contact exists and its ContactID parses to a positive
            // integer.
            int contactId = 0;
            if (contact != null && int.TryParse(contact.ContactID, out contactId) && contactId > 0)
            {
                //Insert or update table NL_CONT_CategoriesTopicsContactSubscribe
                //doubleOptIn = false. cat-topic subscribe = 1 subscribe
                int formId = GetFormId(formObjectId);
                // Two different ids are in play: formId is the FormID property read from the
                // content object, while formObjId is the numeric object id itself. Both are passed
                // to SaveContactCategoryTopics.
                int formObjId = 0;
                int.TryParse(formObjectId, out formObjId);

                int languageId = 0;
                int.TryParse(contact.LanguageID, out languageId);
                // Read before SaveContactCategoryTopics runs below. The later
                // subscribe/unsubscribe split therefore compares the new selection with the topics
                // as they were read at this point.
                List<int> insertedCategoryTopicIds = Utility.GetCategoriesTopicsIdByContact(contactId.ToString());


                // With double opt-in, topics are saved with false as the third argument and the
                // subscription rows are marked for opt-in, so no delivery is created until
                // confirmation. Without it, topics are saved with true and a delivery is queued
                // immediately.
                bool dbOptIn = GetDoubleOptIn(formId);
                if (dbOptIn)
                {
                    Utility.SaveContactCategoryTopics(contactId, categoryTopicIds, false, formId, formObjId);
                    InsertContactCategorySubscriptionNotification(formId, contactId, categoryTopicIds, true,
                                    (int)FormTypeEnum.Form, (int) ContactNotificationRuleTypeEnum.Subscription, insertedCategoryTopicIds);
                }
                else
                {
                    Utility.SaveContactCategoryTopics(contactId, categoryTopicIds, true, formId, formObjId);
                    InsertSubscriptionNotification(formId, contactId, categoryTopicIds, false,
                                    (int)FormTypeEnum.Form, (int)ContactNotificationRuleTypeEnum.Subscription, languageId, insertedCategoryTopicIds);
                }
                
            }
        }

        /// <summary>
        /// Maps a form object id to the form id stored in that object's FormID property. It returns
        /// 0 for an empty, non-numeric or non-positive object id, or when the property does not
        /// parse.
        /// </summary>
        private static int GetFormId(string formObjectId)
        {
            int formId = 0;
            int formObjectIdInt = 0;
            if (int.TryParse(formObjectId, out formObjectIdInt) && formObjectIdInt > 0)
            {
                // Init the domain object
                Renmenex.ContentUpdate.Obj PAGE_MAIN = new Renmenex.ContentUpdate.Obj(formObjectIdInt);

                int.TryParse(PAGE_MAIN.Properties["FormID"].Value, out formId);
            }
            return formId;
        }

        ///<summary>Check whether have double opt in</summary>
        private static bool GetDoubleOptIn(int formId)
        {
            // Returns true only when the form's optIn value equals FormOptInEnum.Double. A missing
            // row, a NULL value or any error gives false, which callers treat as single opt-in.
            bool dbOptIn = false;

            try
            {
                // formId is an int, so the text contains only its digits. Form 12 gives "SELECT
                // optIn FROM NL_FORM WHERE form_id = 12".
                string commandText = string.Format("SELECT optIn FROM NL_FORM WHERE form_id = {0}", formId);
                object dbObject = DB.ExecuteScalar(commandText);
                if (dbObject != null && !Convert.IsDBNull(dbObject))
                    dbOptIn = Convert.ToInt32(dbObject) == (int)FormOptInEnum.Double;
            }
            catch(Exception ex)
            {
                DevLog.Write("SubscriptionNotification", "SubscriptionNotification", "GetDoubleOptIn", ex.Message);
            }
            
            return dbOptIn;
        }
        ///<summary>Check whether have double opt in for showing message or not</summary>
        public static bool IsDoubleOptIn(string formObjectId)
        {
            // Same resolution as the registration path, so an unresolvable object id checks form
            // 0.
            int formId = GetFormId(formObjectId);
            return GetDoubleOptIn(formId);
        }

        ///<summary>
        ///Replace placeholders by contact value and contact params to get plaintext.
        ///</summary>
        ///<param name="formObjectId">object id of form object</param>
        ///<param name="contact">Contact</param>
        public static string GetMailConfirmBody(string formObjectId, Contact contact)
        {
            // Returns an empty string for a null contact, an empty ContactID or an error raised
            // before the text is read. If a later step throws, the text processed up to that step
            // is returned.
            string output = string.Empty;
            try
            {
                if (contact != null && !string.IsNullOrEmpty(contact.ContactID))
                {
                    int languageId = 0;
                    int.TryParse(contact.LanguageID, out languageId);

                    int formId = GetFormId(formObjectId);
                    // The confirmation text lives in a field named after the form. Form 12 gives
                    // "nl_registration_E_12".
                    string mailConfirmFieldName = string.Format("nl_registration_E_{0}", formId);
                    Field mailConfirmObj = new Field();
                    mailConfirmObj.LoadByName(mailConfirmFieldName);
                    // The language is set after loading, before the Text field is read.
                    mailConfirmObj.LanguageCode = languageId;

                    output = mailConfirmObj.Fields["Text"].Plaintext;
                    output = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(output, true);

                    // Relative links in the text are resolved against the public URL plus a
                    // trailing slash.
                    string root = Renmenex.ContentUpdate.Utility.GetPublicUrl() + "/";
                    output = Renmenex.Contact.Utility.ReplaceContact(contact, output, root, formId.ToString());
                }
            }
            catch (Exception ex)
            {
                DevLog.Write("SubscriptionNotification", "SubscriptionNotification", "GetMailConfirmBody", ex.Message);
            }
            return output;
        }

        /// <summary>
        /// Keeps each selected topic that the rule covers and that the contact did not already
        /// have. A null rule list applies no rule filter, and a null stored list excludes nothing.
        /// Source order and duplicates are kept. Example: source {4,4,6}, rule {4,6}, stored {6}
        /// gives {4,4}.
        /// </summary>
        public static List<int> GetSubscriptionCategoriesTopicsInRule(List<int> sourceCategoriesTopics,
            List<int> categoriesTopicsInRule, List<int> insertedCategoryTopicIds)
        {
            List<int> subscriptionTopicsInRule = new List<int>();
            try
            {
                if (sourceCategoriesTopics != null && sourceCategoriesTopics.Any())
                {
                    subscriptionTopicsInRule = sourceCategoriesTopics.Where(id => (categoriesTopicsInRule == null || categoriesTopicsInRule.Contains(id))
                            && (insertedCategoryTopicIds == null || !insertedCategoryTopicIds.Contains(id))).ToList();
                }
            }
            catch (Exception ex)
            {
                DevLog.Write("SubscriptionNotification", "SubscriptionNotification", "GetSubscriptionCategoriesTopicsInRule", ex.Message);
            }

            return subscriptionTopicsInRule;
        }
        
        /// <summary>
        /// Produces stored topics that are no longer selected. It returns empty unless both the
        /// selection and the stored list are non-empty, and also when none of the selected topics
        /// is in the rule. Stored ids are not filtered by the rule. Example: source {3}, rule {3},
        /// stored {3,4,8} gives {4,8}. If source were {7} with 7 outside the rule, the result would
        /// be empty.
        /// </summary>
        public static List<int> GetUnsubscriptionCategoriesTopicsInRule(List<int> sourceCategoriesTopics,
            List<int> categoriesTopicsInRule, List<int> insertedCategoryTopicIds)
        {
            List<int> unsubscriptionTopicsInRule = new List<int>();
            try
            {
                if (sourceCategoriesTopics != null && sourceCategoriesTopics.Any()
                    && insertedCategoryTopicIds != null && insertedCategoryTopicIds.Any())
                {
                    //get selected category topics by notification rule's category topic
                    List<int> sourceInRule = sourceCategoriesTopics.Where(id => (categoriesTopicsInRule == null || categoriesTopicsInRule.Contains(id))).ToList();
                    if (sourceInRule.Any())
                    {
                        //category topic inserted in rule but not in categoriesIds selected
                        unsubscriptionTopicsInRule = insertedCategoryTopicIds.Where(insertedId => !sourceInRule.Contains(insertedId)).ToList();
                    }
                }
            }
            catch (Exception ex)
            {
                DevLog.Write("SubscriptionNotification", "SubscriptionNotification", "GetUnsubscriptionCategoriesTopicsInRule", ex.Message);
            }

            return unsubscriptionTopicsInRule;
        }

        #endregion

        #region // Methods - Private Static

        /// <summary>
        /// Returns null when the procedure yields no rows or fails before any row. With several
        /// rows, each one overwrites the same object, so the last row wins. If reading a column
        /// throws, such as GetString on a NULL sender, the error is logged and the partly filled
        /// object is still returned.
        /// </summary>
        public static ContactNotificationRuleDto GetContactNotificationRule(int formId, int formType)
        {
            ContactNotificationRuleDto dto = null;
            try
            {
                SqlParameter[] sqlParams = new SqlParameter[2];
                sqlParams[0] = new SqlParameter("@FormId", SqlDbType.Int);
                sqlParams[0].Value = formId;
                sqlParams[1] = new SqlParameter("@FormType", SqlDbType.Int);
                sqlParams[1].Value = formType;

                using (SqlDataReader reader = DB.GetReader("udsp_CONT_GetContactNotificationRule", sqlParams))
                {
                    if (reader.HasRows)
                    {
                        dto = new ContactNotificationRuleDto();
                        while (reader.Read())
                        {
                            dto.ContactNotificationRuleId = reader.GetInt32(reader.GetOrdinal("ContactNotificationRuleId"));
                            dto.NotificationServiceId = reader.GetInt32(reader.GetOrdinal("NotificationServiceId"));
                            dto.NotificationOriginId = reader.GetInt32(reader.GetOrdinal("NotificationOriginId"));
                            dto.ContactNotificationRuleTypeId = reader.GetInt32(reader.GetOrdinal("ContactNotificationRuleTypeId"));
                            dto.ObjIdEMailTemplate = reader.GetInt32(reader.GetOrdinal("ObjIdEMailTemplate"));
                            dto.EMailSenderAddress = reader.GetString(reader.GetOrdinal("EMailSenderAddress"));
                            dto.EMailSubject = reader.GetString(reader.GetOrdinal("EMailSubject"));
                        }
                        reader.Close();
                    }
                }
            }
            catch (Exception ex)
            {
                DevLog.Write("SubscriptionNotification", "SubscriptionNotification", "GetContactNotificationRule", ex.Message);
            }

            // if EMailSenderAddress or EMailSubject are null get data from Email Template
            if (dto != null && (string.IsNullOrEmpty(dto.EMailSenderAddress) || string.IsNullOrEmpty(dto.EMailSubject)))
            {
                if (!string.IsNullOrEmpty(dto.ObjIdEMailTemplate.ToString()))
                {
                    var emailSubject = "";
                    // Sender and subject come from the email template's content object, used only
                    // to fill values the rule left empty.
                    var emailSender = GetEmailSenderByTemplateObj(dto.ObjIdEMailTemplate, out emailSubject);
                    // set
                    if (string.IsNullOrEmpty(dto.EMailSenderAddress))
                        dto.EMailSenderAddress = emailSender;
                    // A subject already set on the rule is kept, even when the template supplies
                    // one.
                    if (string.IsNullOrEmpty(dto.EMailSubject))
                        dto.EMailSubject = emailSubject;
                }
            }

            return dto;
        }

        /// <summary>
        /// Reads the template's Subject and Sender properties. When Sender contains something
        /// shaped like an email address, only the first such match is kept, so a display name
        /// followed by an address in angle brackets is reduced to the address. Without a match,
        /// Sender is returned unchanged.
        /// </summary>
        private static string GetEmailSenderByTemplateObj(int objTemplateId, out string emailSubject)
        {
            string sender = string.Empty;
            var objEMailTemplate = new Renmenex.ContentUpdate.Obj(objTemplateId);
            emailSubject = objEMailTemplate.Properties["Subject"].Value;
            sender = objEMailTemplate.Properties["Sender"].Value;
            // check regex email 
            var er = new System.Text.RegularExpressions.Regex(@"\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*");
            if (er.IsMatch(sender))
            {
                var match = er.Match(sender);
                sender = match.Value;
            }
            return sender;
        }

        private static List<SqlParameter> MakeContactCategorySubscriptionNotificationParameters(int formId,
            int formType,  int ruleAction, int contactId, List<int> categoryTopicIds, bool doubleOptIn,
            int contactNotificationRuleId)
        {
            // Same comma-joined form as the unsubscribe path: {3,5} becomes "3,5".
            String ids = string.Join(",", categoryTopicIds.Select(id => id.ToString()).ToArray());

            List<SqlParameter> sqlParams = new List<SqlParameter>();
            sqlParams.Add(new SqlParameter() { ParameterName = "@ContactNotificationRuleId", SqlDbType = SqlDbType.Int, Value = contactNotificationRuleId });
            sqlParams.Add(new SqlParameter() { ParameterName = "@FormId", SqlDbType = SqlDbType.Int, Value = formId });
            sqlParams.Add(new SqlParameter() { ParameterName = "@ContactId", SqlDbType = SqlDbType.Int, Value = contactId });
            sqlParams.Add(new SqlParameter() { ParameterName = "@CategoriesTopicIds", Value = ids });
            sqlParams.Add(new SqlParameter() { ParameterName = "@RuleActionId", SqlDbType = SqlDbType.Int, Value = ruleAction });
            sqlParams.Add(new SqlParameter() { ParameterName = "@FormTypeId", SqlDbType = SqlDbType.Int, Value = formType });
            sqlParams.Add(new SqlParameter() { ParameterName = "@DoubleOptIn", SqlDbType = SqlDbType.Bit, Value = doubleOptIn });

            return sqlParams;
        }

        /// <summary>
        /// Assembles the full delivery row for the insert procedure. It renders the HTML and
        /// plain-text bodies, each through its own HTTP fetch, and loads the contact for name,
        /// mobile and email. The delivery starts InPreparation as an Email delivery in HTML mail
        /// format. The contact entry starts Waiting with the Sender contact type. Every other
        /// optional column is sent as NULL.
        /// </summary>
        private static List<SqlParameter> MakeDeliveriesParameters(ContactNotificationRuleDto dto, int contactId, int languageId, int formId)
        {
            // The web id used in the template URL comes from a SQL ancestor lookup. GetEmailBody
            // separately walks parent objects for the template server.
            int webId = GetWebId(dto.ObjIdEMailTemplate);
            string emailBody = GetEmailBody(webId, dto.ObjIdEMailTemplate, languageId, false, contactId, formId);
            string emailPlaintext = GetEmailBody(webId, dto.ObjIdEMailTemplate, languageId, true, contactId, formId);

            Contact contact = new Contact(contactId.ToString());
            
            List<SqlParameter> sqlParams = new List<SqlParameter>();
            sqlParams.Add(new SqlParameter() { ParameterName = "@fk_NOTIFY_Data_NotificationDelivery_id_MainDelivery", SqlDbType = SqlDbType.Int, Value = DBNull.Value });
            sqlParams.Add(new SqlParameter() { ParameterName = "@fk_NOTIFY_Base_NotificationService_id", SqlDbType = SqlDbType.Int, Value = dto.NotificationServiceId });
            sqlParams.Add(new SqlParameter() { ParameterName = "@fk_NOTIFY_Code_NotificationOrigin_id", SqlDbType = SqlDbType.Int, Value = dto.NotificationOriginId });
            sqlParams.Add(new SqlParameter() { ParameterName = "@fk_delivery_id_NotificationOrigin", SqlDbType = SqlDbType.Int, Value = DBNull.Value });            
            sqlParams.Add(new SqlParameter() { ParameterName = "@fk_language_id", SqlDbType = SqlDbType.Int, Value = languageId });
            sqlParams.Add(new SqlParameter() { ParameterName = "@fk_NOTIFY_Code_DeliveryState_id", SqlDbType = SqlDbType.Int, Value = (int)NotificationDeliveryStatusEnum.InPreparation });
            sqlParams.Add(new SqlParameter() { ParameterName = "@fk_NOTIFY_Code_DeliveryType_id", SqlDbType = SqlDbType.Int, Value = (int)NotificationDeliveryTypeEnum.Email });
            sqlParams.Add(new SqlParameter() { ParameterName = "@ProcessID", Value = DBNull.Value });
            sqlParams.Add(new SqlParameter() { ParameterName = "@Date_CreateDelivery", SqlDbType = SqlDbType.DateTime, Value = DBNull.Value });
            sqlParams.Add(new SqlParameter() { ParameterName = "@UID_CreateDelivery", SqlDbType = SqlDbType.Int, Value = contactId });
            sqlParams.Add(new SqlParameter() { ParameterName = "@Date_StartDelivery", SqlDbType = SqlDbType.DateTime, Value = DBNull.Value });
            sqlParams.Add(new SqlParameter() { ParameterName = "@Date_EndDelivery", SqlDbType = SqlDbType.DateTime, Value = DBNull.Value });
            sqlParams.Add(new SqlParameter() { ParameterName = "@SMS_CallBackNr", Value = DBNull.Value }); // nvarchar(50)
            sqlParams.Add(new SqlParameter() { ParameterName = "@SMS_Message", Value = DBNull.Value }); // nvarchar(1000)
            sqlParams.Add(new SqlParameter() { ParameterName = "@eMail_fk_obj_id_Template", SqlDbType = SqlDbType.Int, Value = dto.ObjIdEMailTemplate });
            // Sender and subject are the values GetContactNotificationRule resolved, including any
            // template fallback.
            sqlParams.Add(new SqlParameter() { ParameterName = "@eMail_SenderAddress", Value = dto.EMailSenderAddress });
            sqlParams.Add(new SqlParameter() { ParameterName = "@eMail_SenderAlias", Value = DBNull.Value });
            sqlParams.Add(new SqlParameter() { ParameterName = "@eMail_Subject", Value = dto.EMailSubject });
            sqlParams.Add(new SqlParameter() { ParameterName = "@eMail_HTML", SqlDbType = SqlDbType.NText, Value = emailBody });
            sqlParams.Add(new SqlParameter() { ParameterName = "@eMail_PlainText", SqlDbType = SqlDbType.NText, Value = emailPlaintext });
            sqlParams.Add(new SqlParameter() { ParameterName = "@fk_contact_Id_NotificationOrigin", SqlDbType = SqlDbType.Int, Value = DBNull.Value }); 
            sqlParams.Add(new SqlParameter() { ParameterName = "@Salutation", Value = contact.Salutation});
            sqlParams.Add(new SqlParameter() { ParameterName = "@Firstname", Value = contact.FirstName});
            sqlParams.Add(new SqlParameter() { ParameterName = "@LastName", Value = contact.SurName });
            sqlParams.Add(new SqlParameter() { ParameterName = "@Mobile", Value = contact.Mobile }); //nvarchar(50)
            sqlParams.Add(new SqlParameter() { ParameterName = "@eMail", Value = contact.Email }); // nvarchar(50)
            sqlParams.Add(new SqlParameter() { ParameterName = "@fk_NOTIFY_Code_DeliveryContactState_id", SqlDbType = SqlDbType.Int, Value = (int)ContactDeliveryStatusEnum.Waiting });
            sqlParams.Add(new SqlParameter() { ParameterName = "@fk_NOTIFY_Code_DeliveryContactType_id", SqlDbType = SqlDbType.Int, Value = (int)ContactDeliveryTypeEnum.Sender });
            sqlParams.Add(new SqlParameter() { ParameterName = "@Date_Click", SqlDbType = SqlDbType.DateTime, Value = DBNull.Value });
            sqlParams.Add(new SqlParameter() { ParameterName = "@Bounce_Errortype", Value = DBNull.Value }); // nvarchar(50)
            sqlParams.Add(new SqlParameter() { ParameterName = "@Bounce_Errormessage", Value = DBNull.Value }); // nvarchar(1000)
            sqlParams.Add(new SqlParameter() { ParameterName = "@Date_Bounce", Value = DBNull.Value });
            sqlParams.Add(new SqlParameter() { ParameterName = "@Change_Count", SqlDbType = SqlDbType.Int, Value = DBNull.Value });
            sqlParams.Add(new SqlParameter() { ParameterName = "@fk_MailFormat", SqlDbType = SqlDbType.Int, Value = (int)MailFormatEnum.HTML });
            sqlParams.Add(new SqlParameter() { ParameterName = "@AdminClick", SqlDbType = SqlDbType.Bit, Value = DBNull.Value });
            
            return sqlParams;
        }

        /// <summary>
        /// Fetches a rendered email body from the template server of the template's parent web
        /// object, then applies the contact-specific replacements. It returns an empty string when
        /// there is no parent web object, the server or template path is empty, or the fetch yields
        /// nothing.
        /// </summary>
        private static String GetEmailBody(int webId, int emailTemplateId, int languageId, bool isPlainText, int contactId, int formId)
        {
            string output = string.Empty;

            Mail emailTemplateObj = new Renmenex.ContentUpdate.Mail();
            emailTemplateObj.Load(emailTemplateId);
            Objects parentObjs = emailTemplateObj.GetParentObjects((int)ObjClassTypeEnum.Web);
            if (parentObjs != null && parentObjs.Count > 0)
            {
                Renmenex.ContentUpdate.Obj objWeb = parentObjs[1];
                // A missing TemplateServer value skips rendering entirely, and the result stays
                // empty.
                string server = objWeb.Properties["TemplateServer"].Value.Trim();
                if (!string.IsNullOrEmpty(server))
                {
                    string protocol = "";
                    // The scheme is added only when neither "http:" nor "https:" appears anywhere
                    // in the server value, ignoring case.
                    if (server.IndexOf("http:", StringComparison.OrdinalIgnoreCase) < 0 && server.IndexOf("https:", StringComparison.OrdinalIgnoreCase) < 0)
                        protocol = "http://";

                    // isPlainText selects the PlainTextTemplate property instead of Template, so
                    // each call can resolve to a different page.
                    var template = isPlainText ? emailTemplateObj.Properties["PlainTextTemplate"].Value.Trim() : emailTemplateObj.Properties["Template"].Value.Trim();
                    if (!string.IsNullOrEmpty(template))
                    {
                        // The trailing slash of the server and the leading slash of the template
                        // path are removed, so exactly one slash joins them. The query carries the
                        // mail object id, language and web id.
                        string url = string.Format("{0}{1}/{2}?mail=true&Page_id={3}&Lang={4}&WebID={5}&notify=true",
                                   protocol, Renmenex.ContentUpdate.Utility.RemoveEndSlash(server), Renmenex.ContentUpdate.Utility.RemoveBeginSlash(template), emailTemplateObj.Id, languageId, webId);
                        // arrange áp dụng 2 trường hợp dùng văn bản trong file eml
                        if (!isPlainText)
                            url += "&arrange=False";    // this is a body of eml that's why url doesn't call ep
                        else
                            url += "&PlainText=true";

                        String error;
                        // The fetch reports failure through error rather than an exception. The
                        // URL and error are logged, and whatever output came back is still used.
                        CUWebPage.__GetString(url, out output, out error);
                        if (error != "")
                        {
                            DevLog.Write("SubscriptionNotification", "SubscriptionNotification.cs", "GetEmailBody - url", url);
                            DevLog.Write("SubscriptionNotification", "SubscriptionNotification.cs", "GetEmailBody", error);
                        }

                        // The plain-text path strips markup in stages: umlaut handling, list
                        // conversion after tag removal, line breaks turned into newlines, leftover
                        // editor tags, then leading spaces. Finally each "[enter]" marker becomes
                        // a real newline.
                        if (isPlainText)
                        {
                            output = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(output, true);
                            output = UtilWysiwyg.ListToPlaintext(UtilCommon.RemoveTags(output));
                            output = UtilWysiwyg.BreakToNewline(output);
                            output = UtilWysiwyg.EditorRemoveTags(output);
                            output = UtilWysiwyg.TrimStartSpace(output);
                            output = output.Replace("[enter]", Environment.NewLine);
                        }
                    }
                }
                // Order matters here. Conditional sections are resolved first, so archive-link
                // tokens inside removed sections are never looked up. Contact placeholders are
                // replaced last with an empty root.
                if(!string.IsNullOrEmpty(output))
                {
                    output = CheckMatchContactCateTopic(output, contactId);
                    output = ReplaceArchiveLink(output, contactId);
                    output = Utility.ReplaceContact(contactId, output, "", formId.ToString());
                }
            }
            return output;
        }

        /// <summary>
        /// Keeps or drops each &lt;PartNotification-ids&gt; section depending on whether the
        /// contact has at least one of the listed topics. The contact's topics are loaded once.
        /// Matches come from the body as it was on entry, and each edit searches the current text
        /// by tag value rather than by match position.
        /// </summary>
        public static string CheckMatchContactCateTopic(string emailBody, int contactId)
        {
            
            DataTable dtCateTopic = GetCateTopicByContactId(contactId);

            Regex regex = new Regex(@"\<PartNotification-[\d,]+\>");
            foreach (Match match in regex.Matches(emailBody))
            {
                string matchTagBegin = match.Value;
                // For the opening tag <PartNotification-3,5> this yields "3,5", and the closing
                // tag searched for is </PartNotification-3,5>.
                string cateTopics = matchTagBegin.Replace("<PartNotification-", "").Replace(">", "").Trim();
                string matchTagEnd = string.Format("</PartNotification-{0}>", cateTopics);
                //exit cateTopicId in table
                if (CheckExistCateTopicInTable(cateTopics, dtCateTopic))
                {
                    // The contact has one of the topics, so only the two tags are removed and the
                    // content inside stays.
                    emailBody = RemoveTag(matchTagBegin, emailBody);
                    emailBody = RemoveTag(matchTagEnd, emailBody);
                }
                else
                {
                    // The contact has none of the topics, so everything from the opening tag
                    // through the closing tag is removed.
                    emailBody = RemoveContentByTagCover(matchTagBegin, matchTagEnd, emailBody);
                }                
            }
            return emailBody;
        }
        //archive link part
        public static string ReplaceArchiveLink(string emailBody, int contactId)
        {
            var latestdeliveryId = 0;
            Regex regex = new Regex(@"\[NLArchiveLink-[\d,]+\]");
            foreach (Match match in regex.Matches(emailBody))
            {
                string linkReplace = string.Empty;
                string matchTagArchive = match.Value;
                string cateTopics = matchTagArchive.Replace("[NLArchiveLink-", "").Replace("]", "").Trim();
                var deliveryId = GetNewestDeliveryIdFromCatTopics(cateTopics, contactId);
                if (deliveryId > 0)
                {
                    try
                    {
                        // GetPreviewArchivLink reads the current HTTP request and may write an
                        // archive file. Any failure here, including running without a request, is
                        // logged and leaves this token empty.
                        linkReplace = GetPreviewArchivLink(deliveryId.ToString());
                    }
                    catch (Exception ex)
                    {
                        DevLog.Write("SubscriptionNotification", "SubscriptionNotification", "ReplaceArchiveLink", ex.Message);
                    }
                    
                    // Example: tokens resolving to deliveries 40 and 55 fill [DeliveryID] with 55,
                    // whatever order the tokens appear in.
                    if (latestdeliveryId < deliveryId)
                    {
                        latestdeliveryId = deliveryId;
                    }
                }
                // String.Replace removes every copy of this token at once. A later identical match
                // finds nothing left to replace, though it still queries the database again.
                emailBody = emailBody.Replace(match.Value, linkReplace);
            }
            if (latestdeliveryId != 0)
            {
                emailBody = emailBody.Replace("[DeliveryID]", latestdeliveryId.ToString());
            }
            return emailBody;
        }

        //====================get data from DB============
        
        private static Int32 GetWebId(Int32 emailTemplateId)
        {
            // Takes one ancestor object of the Web class from the database function. A DBNull
            // result gives 0.
            string commandText = string.Format("SELECT TOP(1) obj_id FROM dbo.GetParentObjects(0, {0}) WHERE obj_class_id = {1}",
              emailTemplateId, (int)ObjClassTypeEnum.Web);
            object dbObject = DB.ExecuteScalar(commandText);
            return Convert.IsDBNull(dbObject) ? 0 : Convert.ToInt32(dbObject);
        }
        
        /// <summary>
        /// Passes the comma-separated topic list as text together with the contact. 0 means no
        /// delivery, which the caller treats as "no link".
        /// </summary>
        private static int GetNewestDeliveryIdFromCatTopics(string multiCateTopic, int contactId)
        {
            SqlParameter[] sqlParams = new SqlParameter[2];
            sqlParams[0] = new SqlParameter("@CatTopicIds", SqlDbType.NVarChar);
            sqlParams[0].Value = multiCateTopic;
            sqlParams[1] = new SqlParameter("@ContactId", SqlDbType.Int);
            sqlParams[1].Value = contactId;
            string commandText = "udsp_NL_GetNewestDeliveryIdFromCatTopics";

            object dbo = DB.ExecuteScalarSP(commandText, sqlParams);

            return Convert.IsDBNull(dbo) ? 0 : Convert.ToInt32(dbo);
        }
        
        /// <summary>
        /// Builds, and on first use writes, a static HTML copy of a newsletter delivery and returns
        /// its public URL. That URL is empty when the archive URL or file name is empty. It needs
        /// HttpContext.Current, because the port and host come from the current request.
        /// </summary>
        public static string GetPreviewArchivLink(string nlDeliveryId)
        { string output = string.Empty;
            Renmenex.ContentUpdate.Obj PAGE_MAIN = new Renmenex.ContentUpdate.Obj();
            // The delivery's content object supplies the FormID, which selects the field below
            // holding the intro, subscribe link and labels.
            PAGE_MAIN.Load(GetNlDeliveryObjId(nlDeliveryID:(nlDeliveryId)));
            string formId = PAGE_MAIN.Properties["FormID"].Value;

            int Port = HttpContext.Current.Request.Url.Port;
            // Only port 81 selects "https". Every other port, including 443, gives "http".
            string Proto = Port == 81 ? "https" : "http";
            string ArUrl = GetDeliveryPublicArUrl(Proto, HttpContext.Current.Request.Url.Host, nlDeliveryId);
            string ArPhysical = GetDeliveryArPhysical(nlDeliveryId);
            
            Field obj = new Field();
            obj.LoadByName("nl_forward_mail_B_" + formId);
            string SubscribeIntro = obj.Fields["SubscribeIntro"].Value;
            
            // The intro is followed by a link to the subscribe URL, with the subscribe label as
            // its text.
            SubscribeIntro = SubscribeIntro + "<br/><br/><a href=\"" + obj.Fields["SubscribeURL"].Value + "\" class=\"alink\" target=\"_new\">" + obj.Fields["SubscribeLabel"].Value + "</a>";
            string SalutationLabel = obj.Fields["SalutationLabel"].Value;
            string EncodingLabel = obj.Fields["EncodingLabel"].Value;
            string ArchivePath = "";
            ArchivePath = GetDeliveryArchivePath(nlDeliveryId);
            // The file name is the attachment label, an underscore and the delivery id, with &, %,
            // quotes, slashes and dots stripped. The label "Issue No. 5" and delivery 88 give
            // "Issue No 5_88".
            string fileName = obj.Fields["AttachementLabel"].Value.ToString() + "_" + nlDeliveryId;
            fileName = fileName.Replace("&", "");
            fileName = fileName.Replace("%", "");
            fileName = fileName.Replace("'", "");
            fileName = fileName.Replace("\"", "");
            fileName = fileName.Replace("/", "");
            fileName = fileName.Replace(".", "");
            // The file is written only if it does not exist yet. Errors reading the source archive
            // propagate to the caller.
            BuildAttachement(SubscribeIntro, SalutationLabel, fileName, ArchivePath, ArPhysical, nlDeliveryId, EncodingLabel);

            if (!string.IsNullOrEmpty(ArUrl) && !string.IsNullOrEmpty(fileName))
                output = ArUrl + fileName + ".html";
            return output;
        }
        
        public static string GetDeliveryPublicArUrl(string protocol, string host, string deliveryId)
        {
            var sqlParams = new List<SqlParameter>() { 
                        new SqlParameter("@deliveryId", deliveryId)
                    };
            string commandText = @"DECLARE @newsletterId AS INT; DECLARE @mainNewsletterId AS INT;
                    SELECT @newsletterId = fk_obj_id FROM NL_DELIVERY WHERE delivery_id = @deliveryId AND obj_type = 23
                    SELECT TOP 1 @mainNewsletterId = obj_Id FROM dbo.GetParentObjects(0, @newsletterId) WHERE obj_class_id = 21
                    SELECT dbo.getPropertyByName(@mainNewsletterId, 'NLArURL', dbo.udfnc_DefaultLanguage() )";

            object value = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(DB.Connection, CommandType.Text, commandText, sqlParams.ToArray());
            string card = value != null ? value.ToString() : "";
            if (string.IsNullOrEmpty(card))
                card = "ar/";
            return string.Format("{2}://{0}/{1}", host, card, protocol);
        }
        
        /// <summary>
        /// Returns the content object id of the delivery row, or 0 when no row matches. Only the
        /// first row is read.
        /// </summary>
        public static int GetNlDeliveryObjId(string nlDeliveryID)
        {
            int output = 0;
            SqlDataReader rd;
            SqlParameter[] param = new SqlParameter[1];
            param[0] = new SqlParameter("@nlid", nlDeliveryID);
            string sql = "SELECT fk_obj_id FROM NL_DELIVERY WHERE (newsletterdelivery_id = @nlid) AND (obj_type = 23)";
            rd = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(DB.Connection, CommandType.Text, sql, param);
            if (rd.Read())
            {
                output = Convert.ToInt32(rd["fk_obj_id"]);
            }
            rd.Close();
            return output;
        }
        
        
        /// <summary>
        /// Loads the contact's topic rows into a table. Any error is swallowed and an empty or
        /// partial table is returned. An empty table makes CheckExistCateTopicInTable return false,
        /// which removes every conditional section from the email.
        /// </summary>
        private static DataTable GetCateTopicByContactId(int contactId)
        {
            DataTable dt = new DataTable();
            SqlDataReader rd;
            SqlParameter[] param = new SqlParameter[1];
            param[0] = new SqlParameter("@ContactId", contactId);
            try
            {
                rd = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(DB.Connection, CommandType.StoredProcedure, "udsp_NL_GetNewCatTopic_SubscribeByContactId", param);
                dt.Load(rd);
                rd.Close();
            }
            catch (Exception)
            {
            }
            
            return dt;
        }

        /// <summary>
        /// Ids are compared as strings against the CateTopicId column, so "05" does not match 5. It
        /// returns true on the first hit, and false for an empty table or an empty id list.
        /// </summary>
        private static bool CheckExistCateTopicInTable(string cateTopics, DataTable dtCateTopic)
        {
            if (dtCateTopic.Rows.Count > 0 && !string.IsNullOrEmpty(cateTopics))
            {
                string[] arrCateTopic = cateTopics.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                foreach (string cateId in arrCateTopic)
                {
                    foreach (DataRow row in dtCateTopic.Rows)
                    {
                        if (cateId.Equals(row["CateTopicId"].ToString()))
                        {
                            return true;
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Removes the characters between the positions Utility.GetBeginIndex and
        /// Utility.GetEndIndex report for the tag in the current text.
        /// </summary>
        private static string RemoveTag(string tag, string emailBody)
        {
            int beginIndex = Renmenex.ContentUpdate.Utility.GetBeginIndex(tag, emailBody);
            int endIndex = Renmenex.ContentUpdate.Utility.GetEndIndex(tag, emailBody);

            return emailBody.Remove(beginIndex, endIndex - beginIndex);
        }
        /// <summary>
        /// The span runs from the opening tag's begin index to the closing tag's end index, so the
        /// tags and everything between them go together.
        /// </summary>
        private static string RemoveContentByTagCover(string tagBegin, string tagEnd, string emailBody)
        {
            int beginIndex = Renmenex.ContentUpdate.Utility.GetBeginIndex(tagBegin, emailBody);
            int endIndex = Renmenex.ContentUpdate.Utility.GetEndIndex(tagEnd,emailBody);

            return emailBody.Remove(beginIndex, endIndex - beginIndex);
        }
        
        
        /// <summary>
        /// Resolves the directory the archive copy is written to. It uses the NLArPath property of
        /// the same ancestor object as GetDeliveryPublicArUrl and falls back to the
        /// NLAttachementPath setting. The result is concatenated directly with the file name, so it
        /// must end with a path separator.
        /// </summary>
        private static string GetDeliveryArPhysical(string deliveryId)
        {
            var sqlParams = new List<SqlParameter>() { 
                        new SqlParameter("@deliveryId", deliveryId)
                    };
            string commandText = @"DECLARE @newsletterId AS INT; DECLARE @mainNewsletterId AS INT;
                    SELECT @newsletterId = fk_obj_id FROM NL_DELIVERY WHERE delivery_id = @deliveryId AND obj_type = 23
                    SELECT TOP 1 @mainNewsletterId = obj_Id FROM dbo.GetParentObjects(0, @newsletterId) WHERE obj_class_id = 21
                    SELECT dbo.getPropertyByName(@mainNewsletterId, 'NLArPath', dbo.udfnc_DefaultLanguage() )";

            object value = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(DB.Connection, CommandType.Text, commandText, sqlParams.ToArray());
            string card = value != null ? value.ToString() : "";
            if (string.IsNullOrEmpty(card))
                card = Renmenex.ContentUpdate.Utility.GetSettingValue("NLAttachementPath");
            return card;
        }
        /// <summary>
        /// Returns the HTMLMail column of the delivery, used as the directory prefix of the source
        /// HTML file. It gives "" when the id is non-numeric or 0, or when the value is NULL.
        /// </summary>
        private static string GetDeliveryArchivePath(string deliveryId)
        {
            int intDeliveryId = 0;
            int.TryParse(deliveryId, out intDeliveryId);
            if (intDeliveryId == 0) return "";

            var sqlParams = new List<SqlParameter>() { 
                        new SqlParameter("@deliveryId", deliveryId)
                    };
            string commandText = @"SELECT HTMLMail FROM NL_DELIVERY WHERE delivery_id =@deliveryId AND obj_type = 23";

            object dbObj = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(DB.Connection, CommandType.Text, commandText, sqlParams.ToArray());
            return dbObj != null ? dbObj.ToString()  : "";
        }

        /// <summary>
        /// Creates the public archive file from the stored delivery HTML only when it does not
        /// exist, so an existing file is never refreshed. The source is read from archivePath +
        /// delivery id + ".html". A missing source file throws from here.
        /// </summary>
        public static void BuildAttachement(String info, String salutation, string fileName, string archivePath, string attachementPysical, String newsletterDeliveryID, String Encoding)
        {
            //Is File exist
            bool existsPhysical = System.IO.File.Exists(attachementPysical + fileName + ".html");
            if (!existsPhysical)
            {
                int beginTagIndex = 0;
                int endTagIndex = 0;
                string htmlText = "";

                System.IO.StreamReader reader = new System.IO.StreamReader(archivePath + newsletterDeliveryID + ".html");
                htmlText += reader.ReadToEnd();
                reader.Close();

                // The test is > 0, so a tag starting at the very first character is not processed.
                // The +9 is the length of "</CUInfo>", so the whole block, both tags included, is
                // replaced by the intro.
                if (htmlText.IndexOf("<CUInfo>") > 0)
                {
                    beginTagIndex = htmlText.IndexOf("<CUInfo>");
                    endTagIndex = htmlText.IndexOf("</CUInfo>") + 9;

                    htmlText = htmlText.Remove(beginTagIndex, endTagIndex - beginTagIndex);
                    htmlText = htmlText.Insert(beginTagIndex, info);
                }

                // +15 is the length of "</CUSalutation>". The block is replaced by the salutation
                // label.
                if (htmlText.IndexOf("<CUSalutation>") > 0)
                {
                    beginTagIndex = htmlText.IndexOf("<CUSalutation>");
                    endTagIndex = htmlText.IndexOf("</CUSalutation>") + 15;

                    htmlText = htmlText.Remove(beginTagIndex, endTagIndex - beginTagIndex);
                    htmlText = htmlText.Insert(beginTagIndex, salutation);
                }

                // Every <CUForward> block is removed entirely. The loop runs until none remains
                // after position 0.
                while (htmlText.IndexOf("<CUForward>") > 0)
                {
                    beginTagIndex = 0;
                    endTagIndex = 0;
                    beginTagIndex = htmlText.IndexOf("<CUForward>");
                    endTagIndex = htmlText.IndexOf("</CUForward>") + 12;

                    htmlText = htmlText.Remove(beginTagIndex, endTagIndex - beginTagIndex);
                }

                if (string.IsNullOrEmpty(Encoding))
                {
                    Encoding = "UTF-8";
                }
                // Each "<Encoding />" marker becomes a meta tag naming the charset, UTF-8 when no
                // label is set.
                htmlText = htmlText.Replace("<Encoding />", "<meta http-equiv=\"Content-Type\" content=\"text/html;charset=" + Encoding + "\" />");
                try
                {
                    // The file is written in the named encoding. If that fails, for example on an
                    // unknown encoding name, the catch writes it again with StreamWriter's default
                    // UTF-8 encoding.
                    System.IO.StreamWriter sw = new System.IO.StreamWriter(attachementPysical + fileName + ".html", false, System.Text.Encoding.GetEncoding(Encoding));
                    sw.Write(htmlText);
                    sw.Close();
                }
                catch
                {
                    System.IO.StreamWriter sw = new System.IO.StreamWriter(attachementPysical + fileName + ".html", false);
                    sw.Write(htmlText);
                    sw.Close();
                }

            }
        }

        /// <summary>
        /// Stores the delivery id as the [NotificationDeliveryID] placeholder value for this
        /// contact's delivery entry. Nothing is saved when no delivery-contact row exists for the
        /// pair, for example when the insert returned 0.
        /// </summary>
        private static void InsertContactPlaceholder(int contactId, int dataNotificationDeliveryId)
        {
            Renmenex.Notification.DataAccess.Data.NotificationDeliveryContact deliveryContact = new Renmenex.Notification.DataAccess.Data.NotificationDeliveryContact(contactId, dataNotificationDeliveryId);
            if (deliveryContact.Id > 0)
            {
                Renmenex.Notification.DataAccess.Data.NotificationDeliveryContactPlaceholder placeholder = new Renmenex.Notification.DataAccess.Data.NotificationDeliveryContactPlaceholder();
                placeholder.DataNotificationDeliveryContactId = deliveryContact.Id;
                placeholder.PlaceholderName = "[NotificationDeliveryID]";
                placeholder.PlaceholderValue = dataNotificationDeliveryId.ToString();
                placeholder.Save();
            }
        }
        #endregion
    }
}
