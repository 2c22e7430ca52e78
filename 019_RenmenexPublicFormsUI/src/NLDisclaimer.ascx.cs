using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.ContentUpdate;
using Renmenex.Contact.UI.Controls;

namespace Renmenex.PublicForms.UI
{
    /// <summary>
    /// Shows the disclaimer for the newsletter subscription
    /// </summary>
    /// <remarks>
    /// No parameters or form items are used, just the given label is shown
    /// </remarks>
    public partial class NLDisclaimer : System.Web.UI.UserControl
    {
        /// <summary>
        /// Instance of ContentUpdate.Field, used to load texts from database
        /// </summary>
        protected Renmenex.ContentUpdate.Field CULabelling;
        /// <summary>
        /// Instance of Utility
        /// </summary>
        private Utility Utility = new Utility();
        /// <summary>
        /// Instance of UtilityCheck
        /// </summary>
        private UtilityCheck UtilityCheck = new UtilityCheck();
        /// <summary>
        /// label of the newsletter form, will be set by the parent page
        /// </summary>
        public string FormLabel;
        /// <summary>
        /// language code, will be set by the parent page
        /// </summary>
        public int FormLang;
        /// <summary>
        /// ID of the newsletter delivery, will be set by the parent page.
        /// </summary>
        /// <remarks>
        /// "0" or empty, if the newsletter is not being sent as a delivery
        /// </remarks>
        public string NLDeliveryID;
        /// <summary>
        /// ID of the notification delivery, will be set by the parent page
        /// </summary>
        /// <remarks>
        /// "0" or empty, if the newsletter is not being sent as a delivery
        /// </remarks>
        public string NotificationDeliveryID;
        /// <summary>
        /// ID of the contact, will be set by the parent page
        /// </summary>
        public string ContactID;

        /// <summary>
        /// Sets the texts in the current language
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            if (Visible)
            {
                CULabelling = new ContentUpdate.Field();
                CULabelling.LanguageCode = FormLang;
                CULabelling.LoadByName("nl_disclaimer_B_" + FormLabel);
                TextLabel.InnerHtml = CULabelling.Fields["TextLabel"].Value;

                if (UtilityCheck.CheckNewsletterDeliveryID(NLDeliveryID))
                {
                    CULabelling.LoadByName("nl_common_A_" + FormLabel);
                    if (!Page.IsPostBack) Utility.SaveDeliveryClick(NLDeliveryID, "-19", ContactID, "109", CULabelling.Fields["Disclaimer"].Value, Utility.IsAdminClick(Request));
                }
            }
        }
    }
}
