/*
 * Runs a password-forgotten form. Page_Load turns FormLabel into a numeric form id, hides the
 * captcha and fills the labels from labelling records. __HandleLabels may show the captcha row
 * again. On submit, __HandleRequest runs the validators; then the contact is looked up by e-mail.
 * For a contact with status "3" or "9", a notification mail is sent unless a per-form limit is set
 * and either a category check or the send count forbids it. Every path replaces the form with an
 * information text, sometimes with a back link. Exceptions are kept in gsDebugMessage and exposed
 * through _DebugMessage.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Renmenex.Contact;
using SendMessage = Renmenex.MessageHandler.SendMessage;
using Renmenex.ContentUpdate;
using Obj = Renmenex.ContentUpdate.Obj;
using Renmenex.MessageHandler;
using Renmenex.Utility;

namespace Renmenex.PublicForms.UI
{
    public partial class NLPasswordForgotten : System.Web.UI.UserControl
    {
        /// <summary>
        /// Shared by every method and reloaded by name each time, so its fields always belong to
        /// the record loaded last.
        /// </summary>
        protected Field clsCULabelling;
        protected Contact.Labelling clsDBLabelling;
        protected Contact.Contact clsContact;

        /// <summary>
        /// Set in __HandleLabels during Page_Load and appended to the e-mail validator tooltip in
        /// __HandleRequest. This relies on Page_Load running before the click handler.
        /// </summary>
        private string _mRequired = "";
        private string gsDebugMessage = "";

        public string FormLabel;
        public int FormLang;
        /// <summary>
        /// Set from FormLabel in Page_Load; Convert.ToInt32 throws if the label is not numeric.
        /// Used as the form id in all three SQL calls.
        /// </summary>
        private int FormularID;

        #region Page Event
        protected void Page_Load(object sender, EventArgs e)
        {
            // An invisible control skips all setup, including the labels.
            if (!this.Visible)
                return;

            FormularID = Convert.ToInt32(FormLabel);

            // The row is hidden first, and __HandleLabels shows it again only when ActivateCaptcha
            // is "1". __HandleRequest later tests rowCaptcha.Visible, so this order decides
            // whether the captcha is checked at all.
            rowCaptcha.Visible = false;
            __HandleLabels();
        }
        #endregion

        #region Config Form Setting

        /// <summary>
        /// Get Limit Number Email for send during periode from "iFormfield.getSettingByKey()
        /// </summary>
        /// <returns></returns>
        private int GetLimitNumberEmailSend()
        {
            Formfield iFormfield = new Formfield();
            // An empty or non-numeric setting parses to 0, which callers treat as no limit.
            string value = iFormfield.getSettingByKey(FormularID, "LimitNumberEmailSend"); // Formfield customize settting
            int valNum = 0; int.TryParse(value, out valNum);
            return valNum;
        }

        /// <summary>
        /// Check with value from Setting of Form
        /// </summary>
        /// <param name="settingLimitNumberEmailSend"></param>
        /// <returns></returns>
        private bool CheckLimitSendEmail(int contactId, int settingLimitNumberEmailSend)
        {
            // A limit of zero or less always allows sending, without querying.
            if (settingLimitNumberEmailSend <= 0) return true;

            // Add it to generic list paramater
            List<SqlParameter> SqlParam = new List<SqlParameter>();

            // Insert first paramater or add paramater
            SqlParam.Add(new SqlParameter("@contact_id", contactId));
            SqlParam.Add(new SqlParameter("@form_id", FormularID));

            // Reads how many mails have been recorded for this contact and form. A DBNull result
            // counts as 0. With a limit of 3, a count of 2 allows a send, but 3 does not.
            object result = Renmenex.ContentUpdate.Utility.ExecScalar(CommandType.Text, "EXEC NL_Get_TotalForgotPassword_Sent @contact_id, @form_id", SqlParam.ToArray(), 120);
            int totalFormatSent = 0;
            if (!Convert.IsDBNull(result))
                totalFormatSent = Convert.ToInt32(result);

            if (settingLimitNumberEmailSend > totalFormatSent)
                return true;

            return false;
        }

        /// <summary>
        /// SP: [NL_Match_Contact_Categories_PasswordCheck]
        /// </summary>
        /// <returns></returns>
        private bool CheckMatchContactCategoriesPasswordCheck(int contactId)
        {
            // Add it to generic list paramater
            List<SqlParameter> SqlParam = new List<SqlParameter>();

            // Insert first paramater or add paramater
            SqlParam.Add(new SqlParameter("@contact_id", contactId));
            SqlParam.Add(new SqlParameter("@obj_id", FormularID));

            // Sending is allowed only if the procedure returns a true value. DBNull counts as not
            // matching.
            object result = Renmenex.ContentUpdate.Utility.ExecScalar(CommandType.Text, "EXEC NL_Match_Contact_Categories_PasswordCheck @contact_id, @obj_id", SqlParam.ToArray(), 120);

            bool isValid = false;
            if (!Convert.IsDBNull(result))
                isValid = Convert.ToBoolean(result);

            return isValid;
        }

        private void InsertForgotPassword(int contactId)
        {
            // Both values are ints and are formatted straight into the command text.
            string mySql = String.Format("EXEC NL_Insert_ForgotPassword {0}, {1}",
                contactId,
                FormularID);


            Renmenex.ContentUpdate.Utility.ExecNonQuery(mySql, 120);
        }

        #endregion

        #region Button Sender
        /// <summary>
        /// Event, wenn der Button Absenden gedruckt wird
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void butSave_Click(object sender, EventArgs e)
        {
            // This must run before Page.IsValid is read. It calls the validators explicitly and
            // can mark the captcha invalid.
            __HandleRequest();

            if (!Page.IsValid) return;

            #region new code

            #region SetParameterSendMailForForget
            SendMessage clsSendMessage = new SendMessage();
            Address clsAddress = new Address();
            TextBox txbEmail = (TextBox)FindControl("txbEmail");
            clsCULabelling = new Field();
            clsCULabelling.LanguageCode = FormLang;
            clsCULabelling.LoadByName("nl_common_A_" + FormLabel);
            // The form URL is placed into the mail body and into the message's Form description.
            string _URL = clsCULabelling.Fields["formularurl"].Plaintext;

            clsContact = new Contact.Contact();
            clsContact.Email = txbEmail.Text;
            // The status is cleared before Search; afterwards, ContactID and ContactStatus decide
            // which branch runs.
            clsContact.ContactStatus = "";
            clsContact.Search();
            #endregion

            #region Setting Limit Send Mail
            int limitSend = GetLimitNumberEmailSend();
            int contactId = 0;
            // An empty or non-numeric ContactID leaves contactId at 0.
            int.TryParse(clsContact.ContactID, out contactId);
            #endregion

            try
            {

                // An unknown address or any other status takes the else branch below, which shows
                // the same InformationEmailExistent text.
                if ((clsContact.ContactID != "") && ((clsContact.ContactStatus == "3")
                     || ((clsContact.ContactStatus == "9"))))
                {
                    // With no limit set, both checks are skipped. Otherwise the category check
                    // runs first, and the count query runs only if it passes.
                    if (limitSend <= 0 || (CheckMatchContactCategoriesPasswordCheck(contactId) && CheckLimitSendEmail(contactId, limitSend)))
                    {
                        clsCULabelling.LoadByName("nl_notification_C_" + FormLabel);
                        clsSendMessage.Sender = clsCULabelling.Fields["Sender"].Plaintext;
                        clsSendMessage.SenderAlias = clsCULabelling.Fields["Alias"].Plaintext;
                        clsSendMessage.Recipient = clsContact.Email;
                        clsSendMessage.RecipientAlias = "";
                        clsSendMessage.Subject = clsCULabelling.Fields["Subject"].Plaintext;
                        string msgBodyFromLabeling = clsCULabelling.Fields["Text"].Plaintext;
                        clsSendMessage.Body = clsAddress.ReplaceContact(clsContact, msgBodyFromLabeling, _URL, FormLabel);
                        // Set Form name and Id to clsSendMessage Message gen by SendEmail
                        clsSendMessage.Form = "PasswordForgotten "+ _URL + "FormId:" + FormLabel;
                        // Convert.ToInt32 throws on a non-numeric ID, and the catch below takes
                        // that.
                        clsSendMessage.ContactID = Convert.ToInt32(clsContact.ContactID);
                        clsSendMessage.LanguageID = Convert.ToInt32(clsContact.LanguageID);
                        clsSendMessage.IsSavedToDB = true;
                        clsSendMessage.ConnString = DB.Connection;
                        clsSendMessage.Send();
                        // Save To DB (nl_forgot_password)
                        if (limitSend > 0) InsertForgotPassword(contactId);
                        clsCULabelling.LoadByName("nl_PasswordForgotten_B_" + FormLabel);
                        // Looks for the direct child link object named "BackToForm". When it is
                        // absent, GetBackLink returns an empty link, and only the content is
                        // shown.
                        var backFormField = clsCULabelling.GetDirectChildObjects((int)CUClass.Link).FindByObjName("BackToForm");
                        string backFormTitle;
                        var backLink = GetBackLink(backFormField, out backFormTitle);
                        string content = clsCULabelling.Fields["InformationEmailExistent"].Value;
                        // The back link is placed inside a single-quoted backToForm JavaScript
                        // call, and its title becomes the anchor text.
                        lblText.InnerHtml = !string.IsNullOrEmpty(backLink) ? string.Format("{0}<p class='pwd-back-form'><a href=\"javascript:backToForm('{1}')\">{2}</a></p>", content, backLink, backFormTitle) : content;
                    }
                    else
                    {
                        clsCULabelling.LoadByName("nl_PasswordForgotten_B_" + FormLabel);
                        var backFormField = clsCULabelling.GetDirectChildObjects((int)CUClass.Link).FindByObjName("BackToForm");
                        string backFormTitle;
                        var backLink = GetBackLink(backFormField, out backFormTitle);
                        string content = clsCULabelling.Fields["InformationPasswordForgotLimit"].Value;
                        // An empty limit message falls back to the normal confirmation text.
                        if (string.IsNullOrEmpty(content))
                            content = clsCULabelling.Fields["InformationEmailExistent"].Value;
                        lblText.InnerHtml = !string.IsNullOrEmpty(backLink) ? string.Format("{0}<p class='pwd-back-form'><a href=\"javascript:backToForm('{1}')\">{2}</a></p>", content, backLink, backFormTitle) : content;
                    }
                    // Hides the inputs and buttons so that only the message in lblText remains.
                    butSave.Visible = false;
                    butClear.Visible = false;
                    fsFormular.Visible = false;
                    ValidationSummary1.Visible = false;
                }
                else
                {
                    clsCULabelling.LoadByName("nl_PasswordForgotten_B_" + FormLabel);
                    lblText.InnerHtml = clsCULabelling.Fields["InformationEmailExistent"].Value;
                    butSave.Visible = false;
                    butClear.Visible = false;
                    fsFormular.Visible = false;
                    ValidationSummary1.Visible = false;
                }
            }
            catch (Exception ex)
            {
                // The message is kept for _DebugMessage and not rethrown. Controls already changed
                // before the exception stay changed.
                gsDebugMessage = ex.Message;

            }
            #endregion
        }
        private string GetBackLink(Obj backFormField, out string description)
        {
            description = string.Empty;
            // GetLinkInfo fills description through its ref argument. A null field gives an empty
            // link and an empty description.
            return backFormField != null ? backFormField.Id.GetLinkInfo(ref description, false, true) : string.Empty;
        }
        /// <summary>
        /// Event, wenn der Button Zurcksetzen gedrckt wird 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void butClear_Click(object sender, EventArgs e)
        {
            //Reset Form
            Response.Redirect(Request.Url.AbsoluteUri);
        }
        #endregion

        #region HandleRequest
        /// <summary>
        /// Sets up and runs the validators; butSave_Click then reads Page.IsValid.
        /// </summary>
        private void __HandleRequest()
        {
            clsCULabelling = new Field();
            clsCULabelling.LanguageCode = FormLang;
            clsCULabelling.LoadByName("nl_PasswordForgotten_B_" + FormLabel);

            RequiredFieldValidator rfvEmail = (RequiredFieldValidator)FindControl("rfvEmail");
            RequiredFieldValidator rfvCaptcha = (RequiredFieldValidator)FindControl("rfvCaptcha");

            TextBox txbEmail = (TextBox)FindControl("txbEmail");
            TextBox txbCaptcha = (TextBox)FindControl("txbCaptcha");

            rfvEmail.Enabled = true;
            // Asterisks are removed from the label text before it is used as the error message.
            rfvEmail.ErrorMessage = clsCULabelling.Fields["AdivceEmailLabel"].Value.Replace("*", "");
            rfvEmail.CssClass = "validation";
            rfvEmail.ToolTip = rfvEmail.ErrorMessage + _mRequired;
            txbEmail.CssClass = "validation";

            if (rfvEmail != null) rfvEmail.Validate();
            if (rowCaptcha.Visible && rfvCaptcha != null) rfvCaptcha.Validate();

            // The captcha text must equal the session value exactly, including case. A missing
            // session value counts as a mismatch. On a mismatch the field is cleared and the
            // validator is set invalid, which makes Page.IsValid false.
            if (rowCaptcha.Visible && (Session["CUCaptchaText"] == null || !txbCaptcha.Text.Equals(Session["CUCaptchaText"].ToString())))
            {
                rfvCaptcha.IsValid = false;
                txbCaptcha.Text = string.Empty;
            }
        }
        #endregion

        #region Functions: __HandleLabels
        /// <summary>
        /// __HandleLabels()
        /// </summary>
        private void __HandleLabels()
        {
            clsCULabelling = new Field();
            clsDBLabelling = new Contact.Labelling(FormLang.ToString());

            //Label Textfield1
            clsCULabelling.LanguageCode = FormLang;
            clsCULabelling.LoadByName("nl_PasswordForgotten_A_" + FormLabel);

            // Shows the intro text on load; butSave_Click later overwrites it with the result
            // message.
            lblText.InnerHtml = clsCULabelling.Fields["TextLabel"].Value;

            //Buttons
            clsCULabelling.LoadByName("nl_PasswordForgotten_B_" + FormLabel);
            butSave.Text = clsCULabelling.Fields["SaveButton"].Value.EditorReplaceUmlaut();
            butSave.ToolTip = clsCULabelling.Fields["SaveButton"].Value.EditorReplaceUmlaut();
            butClear.Text = clsCULabelling.Fields["CancelButton"].Value.EditorReplaceUmlaut();
            butClear.ToolTip = clsCULabelling.Fields["CancelButton"].Value.EditorReplaceUmlaut();

            lblEmail.Text = clsCULabelling.Fields["InputEmail"].Value + "<span class=\"validation\">*</span>";
            lblCaptcha.Text = clsCULabelling.Fields["InputCaptcha"].Value + "<span class=\"validation\">*</span>";

            // Only the exact value "1" turns the captcha on.
            if (clsCULabelling.Fields["ActivateCaptcha"].Value.Equals("1"))
                rowCaptcha.Visible = true;

            //ValidationSummary 
            ValidationSummary1.HeaderText = clsCULabelling.Fields["AdviceHeaderText"].Value;

            //ToultTip
            _mRequired = clsCULabelling.Fields["AdviceToolTipLabel"].Value;
        }
        #endregion

        /// <summary>
        /// Exposes the exception message that butSave_Click's catch stores, and can also be set
        /// from outside.
        /// </summary>
        public string _DebugMessage
        {
            get { return gsDebugMessage; }
            set { gsDebugMessage = value; }
        }
    }
}
