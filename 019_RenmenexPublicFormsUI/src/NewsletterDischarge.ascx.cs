/*
 * Offers a contact who arrives from a newsletter link a choice between the categories page and a
 * confirmation step that sets the contact's status. Page_Load checks the contact from the ci and
 * co query values, fills all labels, shows the choice buttons and hides the confirmation panel.
 * NewsletterButton_Click switches to the panel, where OK updates the contact and redirects to
 * ThanksURL and cancel switches back. Whether the categories button shows depends on the "visible"
 * field of whichever labelling set is loaded when setVisible runs. A valid nd delivery ID enables
 * click and change counting.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.Contact;
using Renmenex.SessionState;
using Renmenex.ContentUpdate;

namespace Renmenex.PublicForms.UI
{
    public class NewsletterDischarge : System.Web.UI.UserControl
    {
        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();

        protected Language CULanguage;
        protected Field CULabelling;
        protected Renmenex.Contact.Contact Contact;
        protected DataSet DSContact;

        protected String UserNavigation;
        protected String Language;
        protected String NDID;
        protected String Code;
        /// <summary>
        /// Reset to false on every load and set to true only for a valid delivery ID;
        /// DischargeOKButton_Click reads it.
        /// </summary>
        protected bool countUser;

        protected String UserAddress;
        protected String UserCategories;
        protected String UserUnsubscribe;
        /// <summary>
        /// Set by Labelling on every load, so it is ready by the time DischargeOKButton_Click
        /// redirects.
        /// </summary>
        protected String ThanksURL;

        protected HtmlGenericControl CategoriesInfoLabel;
        protected Button CategoriesButton;
        protected HtmlGenericControl NewsletterInfoLabel;
        protected Button NewsletterButton;
        protected TextBox ContactIDTextBox;
        protected Panel DischargePanel;
        protected HtmlGenericControl DischargeTitleLabel;
        protected HtmlGenericControl DischargeQuestionLabel;
        protected Button DischargeOKButton;
        protected Button DischargeNOKButton;

        protected void Page_Load(object sender, EventArgs e)
        {
            this.Contact = new Renmenex.Contact.Contact();
            CULanguage = new Language();
            CULabelling = new Field();

            NDID = this.Utility.GetQueryString("nd", "0");
            ContactIDTextBox.Text = this.Utility.GetQueryString("ci", "0");
            Code = this.Utility.GetQueryString("co", "");
            // From here on, ContactIDTextBox holds the ID that the permission check returns, and
            // later handlers and the redirect use that ID.
            ContactIDTextBox.Text = this.UtilityCheck.CheckContactPermission(ContactIDTextBox.Text, Code, Permission.read);
            this.Contact.Load(ContactIDTextBox.Text);

            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(this.Contact.LanguageID));

            Labelling();
            // At this point setVisible reads "visible" from user_discharge_C, the set Labelling
            // loaded last; the check below then applies the user_categories_A rule to both the
            // categories label and the button.
            setVisible(true);

            CULabelling.LoadByName("user_categories_A");
            if (CULabelling.Fields["visible"].Value != "1")
            {
                CategoriesInfoLabel.Visible = false;
                CategoriesButton.Visible = false;
            }

            countUser = false;
            if (this.UtilityCheck.CheckNewsletterDeliveryID(NDID))
            {
                countUser = true;
                CULabelling.LoadByName("user_info");
                // Counts a click only on the first request, not on the button postbacks.
                if (!this.Page.IsPostBack) this.Utility.SaveDeliveryClick(NDID, "-13", ContactIDTextBox.Text, "103", CULabelling.Fields["UserUnsubscribe"].Value, Utility.IsAdminClick(Request));
            }
        }

        private void Labelling()
        {
            CULabelling.LoadByName("user_discharge_B");
            CategoriesInfoLabel.InnerHtml = CULabelling.Fields["CategoriesInfoLabel"].Value;
            NewsletterInfoLabel.InnerHtml = CULabelling.Fields["NewsletterInfoLabel"].Value;
            CategoriesButton.Text = ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["CategoriesButton"].Value, true);
            NewsletterButton.Text = ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["NewsletterButton"].Value, true);

            CULabelling.LoadByName("user_discharge_C");
            DischargeTitleLabel.InnerHtml = CULabelling.Fields["DischargeTitleLabel"].Value;
            DischargeQuestionLabel.InnerHtml = CULabelling.Fields["DischargeQuestionLabel"].Value;
            DischargeOKButton.Text = ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["DischargeOKButton"].Value, true);
            DischargeNOKButton.Text = ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["DischargeNOKButton"].Value, true);
            ThanksURL = CULabelling.Fields["ThanksURL"].Value;
        }

        /// <summary>
        /// With flag true, shows the choice buttons and hides the panel; with false, the reverse.
        /// The categories button stays hidden whenever the loaded set's "visible" is not "1".
        /// </summary>
        private void setVisible(bool flag)
        {
            if (CULabelling.Fields["visible"].Value != "1")
            {
                CategoriesButton.Visible = false;
            }
            else
            {
                CategoriesButton.Visible = flag;
            }
            NewsletterButton.Visible = flag;

            if (flag)
            {
                DischargePanel.Visible = false;
            }
            else
            {
                DischargePanel.Visible = true;
            }
        }

        protected void CategoriesButton_Click(object sender, EventArgs e)
        {
            // Passes on co, the checked contact ID and nd, so the categories page can repeat the
            // same permission and delivery checks.
            Response.Redirect("uc.aspx?co=" + Code + "&ci=" + ContactIDTextBox.Text + "&nd=" + NDID);
        }

        protected void NewsletterButton_Click(object sender, EventArgs e)
        {
            // Here "visible" comes from whichever set Page_Load loaded last: user_info for a valid
            // delivery ID, user_categories_A otherwise.
            setVisible(false);
            DischargePanel.Visible = true;
        }

        protected void DischargeNOKButton_Click(object sender, EventArgs e)
        {
            // Reloads user_discharge_C first so setVisible and the user_categories_A check repeat
            // the same order Page_Load uses.
            CULabelling.LoadByName("user_discharge_C");
            setVisible(true);
            CULabelling.LoadByName("user_categories_A");
            if (CULabelling.Fields["visible"].Value != "1")
            {
                CategoriesButton.Visible = false;
            }
        }

        protected void DischargeOKButton_Click(object sender, EventArgs e)
        {
            // Reloads the contact before changing it, so Update writes the stored record with only
            // ContactStatus changed to "9".
            this.Contact.Load(ContactIDTextBox.Text);
            this.Contact.ContactStatus = "9";
            this.Contact.Update();

            if (countUser)
            {
                this.Utility.SaveDeliveryChangeCount(NDID, "-13", ContactIDTextBox.Text);
            }
            Response.Redirect(ThanksURL);
        }
    }
}
