/*
 * Shows the one-click newsletter unsubscribe page and carries out the unsubscribe itself.
 * Page_Load reads a labelling record named from a fixed prefix plus FormLabel, in language
 * FormLang. When the "er" query value is present it shows only an error text; otherwise it fills
 * the intro and detail text and may add a link to further subscriptions, built from query values.
 * Execute is called separately with a language and a label. It runs a stored procedure when the
 * labelling's Activate flag is true, and if that returns true it calls SendMail to e-mail the
 * contact. Page_Load, Execute and SendMail each replace the shared CULabelling, so it holds
 * whichever record was loaded last.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Text.RegularExpressions;
using Renmenex.Contact;
using SendMessage = Renmenex.MessageHandler.SendMessage;
using Renmenex.ContentUpdate;
using Renmenex.MessageHandler;
using Renmenex.Utility;

namespace Renmenex.PublicForms.UI
{
    /// <summary>
    /// OneClick unsubscriptions form user control
    /// </summary>
    public partial class NLOneClickUnsubscribe : System.Web.UI.UserControl
    {
        /// <summary>
        /// Reads query-string values, returning the given default when a key is missing.
        /// </summary>
        Renmenex.PublicForms.UI.Utility Utility = new Renmenex.PublicForms.UI.Utility();
        protected Field CULabelling;
        /// <summary>
        /// The form label is appended to build the labelling name; for example, label "12" gives
        /// "nl_discharge_H_12".
        /// </summary>
        private string OneclickUnsubscribeKey = "nl_discharge_H_";
        public int FormLang;
        public string ContactID;
        public string FormLabel;
        public string DeliveryId;
        #region Page Event
        /// <summary>
        /// Page OnInit event
        /// </summary>
        protected void Page_Init(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Page OnLoad event
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            CULabelling = new Field();
            CULabelling.LanguageCode  = FormLang;
            CULabelling.LoadByName(string.Format(OneclickUnsubscribeKey + "{0}", FormLabel));

            // Any non-empty "er" value shows only ErrorLabel. The return skips the detail text and
            // the further-link setup, so those controls keep their markup defaults.
            if (Utility.GetQueryString("er", "") != "")
            {
                intro.Text = CULabelling.Fields["ErrorLabel"].Value;
                return;
            }

            intro.Text = CULabelling.Fields["introduction"].Value;
            detail.Text = CULabelling.Fields["text"].Value;

            // Case 2 is the default text and link type; case 3 overrides both below.
            var text = CULabelling.Fields["LinkText_case2"].Properties["value"].Value;
            var furtherLinkType = "2";
            // Only "2" or "3" shows the further link. Any other value, including an empty one,
            // hides its container.
            if (CULabelling.Fields["FurtherLinkType"].Properties["value"].Value == "2"
                || CULabelling.Fields["FurtherLinkType"].Properties["value"].Value == "3")
            {
                if (CULabelling.Fields["FurtherLinkType"].Properties["value"].Value == "3")
                {
                    text = CULabelling.Fields["LinkText_case3"].Properties["value"].Value;
                    furtherLinkType = "3";
                }

                // Each query value is URL-encoded on its own, and "ln" defaults to "0". For
                // example, type "3" with ci=5 gives "...&ci=5&p=3".
                var href = string.Format("nlpro.aspx?fi={0}&ln={1}&co={2}&ci={3}&p={4}", HttpUtility.UrlEncode(Utility.GetQueryString("fi", "")), HttpUtility.UrlEncode(Utility.GetQueryString("ln", "0")), HttpUtility.UrlEncode(Utility.GetQueryString("co", "")), HttpUtility.UrlEncode(Utility.GetQueryString("ci", "")), furtherLinkType);
                // The href is attribute-encoded, but the link text goes into the markup as the
                // labelling holds it.
                lnkFurther.Text = string.Format("<a class='further-link' href='{0}'>{1}</a>", HttpUtility.HtmlAttributeEncode(href), text);
                furtherDesc.Text = CULabelling.Fields["FurtherSubscriptionsDesc"].Properties["Value"].Value;
            }
            else
            {
                furtherLinkContainer.Visible = false;
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Execute unsubscribe
        /// </summary>
        /// <param name="formLang">language of current form</param>  
        /// <param name="formLabel">current form name</param>      
        public void Execute(int formLang, string formLabel)
        {
            try
            {
                CULabelling = new Field();
                CULabelling.LanguageCode  = formLang;
                CULabelling.LoadByName(string.Format(OneclickUnsubscribeKey + "{0}", formLabel));

                // Nothing runs unless the labelling's Activate value reads as true through IsTrue.
                if (CULabelling.Fields["Activate"].Properties["value"].Value.IsTrue())
                {
                    var unsubscribeOpt = CULabelling.Fields["UnsubscribeOpt"].Properties["Value"].Value;

                    string spName = "udsp_NL_OneClickUnsubscribe";
                    SqlParameter[] sp = new SqlParameter[4];
                    sp[0] = new SqlParameter("@contactid", ContactID);
                    sp[1] = new SqlParameter("@DeliveryId", DeliveryId);
                    sp[2] = new SqlParameter("@FormId", FormLabel);
                    sp[3] = new SqlParameter("@OneclickUnsubscribeType", unsubscribeOpt);

                    // ExecuteScalar returns the first column of the first row that the procedure
                    // yields.
                    var returnValue = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(DB.Connection, CommandType.StoredProcedure, spName, sp);
                    System.Diagnostics.Debug.WriteLine(string.Format("exec {0} {1} {2} {3} {4}", spName, ContactID, DeliveryId, FormLabel, unsubscribeOpt));

                    bool success;
                    // bool.TryParse accepts only "true" or "false", ignoring case. A result of "1"
                    // therefore leaves success false, and no mail is sent. A null result makes
                    // ToString throw, and the catch below logs it.
                    bool.TryParse(returnValue.ToString(), out success);
                    if (success)
                    {
                        SendMail(formLang, formLabel);
                    }
                }
            }
            catch (Exception ex)
            {
                // The exception is logged with its message only and is not rethrown, so a caller
                // of Execute cannot see that it failed.
                DevLog.Write("PublicForms", string.Format("OneClickUnsubscribe error udsp_NL_OneClickUnsubscribe - {0}", ex.Message));
            }
        }

        /// <summary>
        /// Send mail for unsubscribe
        /// </summary>
        /// <param name="formLang">language of current form</param>  
        /// <param name="formLabel">current form name</param>    
        private void SendMail(int formLang, string formLabel)
        {
            CULabelling = new Field();
            CULabelling.LanguageCode = formLang;
            // The notification text comes from a separate labelling record, which replaces the one
            // loaded by Execute.
            CULabelling.LoadByName(string.Format("nl_notification_D_{0}", formLabel));

            if (CULabelling.Fields["active"].Properties["value"].Value.IsTrue())
            {
                Address clsAddress = new Address();
                SendMessage clsSendMessage = new SendMessage();
                // The recipient is the contact named by the "ci" query value, not by the ContactID
                // field.
                Contact.Contact clsContact = new Contact.Contact(Utility.GetQueryString("ci", ""));

                #region Sender And Recipient
                clsSendMessage.Sender = CULabelling.Fields["Sender"].Plaintext;
                clsSendMessage.SenderAlias = CULabelling.Fields["Alias"].Plaintext;
                clsSendMessage.Recipient = clsContact.Email;
                clsSendMessage.RecipientAlias = "";
                #endregion

                #region Body
                clsSendMessage.Subject = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["Subject"].Plaintext, true);
                // IsMail is set before Plaintext is read, so the body text is produced in mail
                // form.
                CULabelling.Fields["Text"].IsMail = true;
                string msgBodyFromLabeling = CULabelling.Fields["Text"].Plaintext;
                msgBodyFromLabeling = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(msgBodyFromLabeling, true);
                clsSendMessage.Body = clsAddress.ReplaceContact(clsContact, msgBodyFromLabeling, GetCurrentURL(), FormLabel);
                #endregion

                clsSendMessage.Send();
            }
        }

        /// <summary>
        /// Get link of current form
        /// </summary>
        /// <returns>link of current form</returns>		
        private string GetCurrentURL()
        {
            var rex = new System.Text.RegularExpressions.Regex("/[a-z0-9]+.aspx", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
            var strLink = Request.Url.ToString();
            var iMatch = rex.Match(strLink);
            if (iMatch.Success)
            {
                strLink = strLink.Substring(0, iMatch.Index + 1); //+1 => last slash should not be substring
            }
            else
            {
                // The fallback applies when the page name holds characters outside a-z and 0-9. It
                // keeps everything up to five characters before ".aspx".
                var searchStr = ".aspx";
                var iPos = strLink.IndexOf(searchStr);
                strLink = strLink.Substring(0, iPos - 5); //contains xxxnewsletter.aspx => -5 for remove "/form"
            }

            return strLink;
        }
        #endregion
    }
}
