/*
 * Handles the double opt-in link. It identifies the contact from the "ci", "co" and "fi" query
 * values, checks its status, and then either offers activation and deletion buttons or shows the
 * already-active message. Activation sets status "3" and shows a link to the profile page ua.aspx;
 * deletion sets status "9". Both handlers rely on Page_Load having loaded Contact and set the
 * language on the same request.
 */
namespace Renmenex.PublicForms.UI
{
    using System;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;

    public class DoubleOptInPage : System.Web.UI.Page
    {
        protected Renmenex.ContentUpdate.Language CULanguage;
        protected Renmenex.ContentUpdate.Field CULabelling;
        protected Renmenex.Contact.Contact Contact;
        protected string Language;
        protected string Code;
        protected string ContactID;
        protected System.Web.UI.WebControls.Label Label1;
        protected System.Web.UI.WebControls.Button Button1;
        protected System.Web.UI.WebControls.Panel Panel1;
        protected System.Web.UI.WebControls.Label Label2;
        protected System.Web.UI.WebControls.Button Button2;
        protected System.Web.UI.WebControls.Panel Panel2;
        protected System.Web.UI.HtmlControls.HtmlHead head;
        protected System.Web.UI.HtmlControls.HtmlForm form1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl TitleH1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl IntroH2;
        protected System.Web.UI.WebControls.Panel ActivPanel;
        protected System.Web.UI.WebControls.Label IntroLabel;
        protected System.Web.UI.WebControls.Button ActivButton;
        protected System.Web.UI.WebControls.Label DeleteLabel;
        protected System.Web.UI.WebControls.Button DeleteButton;
        protected System.Web.UI.HtmlControls.HtmlGenericControl MessageInfo;
        protected System.Web.UI.HtmlControls.HtmlGenericControl MessageLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl FooterDiv;

        private Address Address = new Address();
        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();
 
        protected void Page_Load(object sender, EventArgs e)
        {            
            Contact = new Renmenex.Contact.Contact();
            CULanguage = new Renmenex.ContentUpdate.Language();
            CULabelling = new Renmenex.ContentUpdate.Field();
            
            Code = Utility.GetQueryString("co", "");
            ContactID = Utility.GetQueryString("ci", "0");
            // The ID returned by CheckContactPermission, not the raw query value, is used for
            // every later load and check.
            ContactID = UtilityCheck.CheckContactPermission(ContactID, Code, 2, Utility.GetQueryString("fi", "1"));
            Contact.Load(ContactID);

            // wenn status schon aktiv dann redirect auf er.aspx
            if (UtilityCheck.CheckContactStatus(ContactID, Code, 2) == false)
            {
                // When the status 2 check fails, a passing status 3 check means the contact is
                // already active, so the activation panel is replaced by the message. Any other
                // outcome leaves the page through er.aspx.
                if (UtilityCheck.CheckContactStatus(ContactID, Code, 3) == true)
                {
                    ActivPanel.Visible = false;
                    MessageInfo.Visible = true;
                }
                else
                {
                    Response.Redirect("er.aspx");
                }
            }        

            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Contact.LanguageID) ); 
            CULabelling.LoadByName("user_reg_doi");
            this.Page.Title = CULabelling.Fields["TitleLabel"].Value;
            TitleH1.InnerHtml = CULabelling.Fields["TitleLabel"].Value;
            // ReplaceContact fills the contact's data into the intro template.
            IntroLabel.Text = Address.ReplaceContact(this.Contact, CULabelling.Fields["IntroLabel"].Value, "", "");
            ActivButton.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["ActivButton"].Value, true);
            DeleteLabel.Text = CULabelling.Fields["DeleteLabel"].Value;
            DeleteButton.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["DeleteButton"].Value, true);
            FooterDiv.InnerHtml = CULabelling.Fields["FooterLabel"].Value;

            // Loaded last, so MessageLabel holds the already-active text. Both button handlers
            // overwrite it.
            CULabelling.LoadByName("user_reg_activ");
            MessageLabel.InnerHtml = CULabelling.Fields["IntroLabel"].Value;
        }

        protected void ActivButton_Click(object sender, EventArgs e)
        {
            Contact.ContactStatus = "3";
            Contact.Code = Contact.Code;
            Contact.Save();
            Renmenex.PublicForms.UI.Utility.CheckedTopicWhenActiveUser(ContactID);

            string url = Request.Url.ToString();
            int pos = url.IndexOf("doi.aspx");
            url = url.Substring(0, pos);

            CULabelling.LoadByName("user_reg_doi2");
            string softtext = CULabelling.Fields["InLabel"].Value;
            // The [ProfilURL] placeholder becomes a link to ua.aspx carrying the contact's code
            // and ID, with the URL itself as the link text.
            softtext = softtext.Replace("[ProfilURL]", "<a href=\"" + url + "ua.aspx?co=" + Contact.Code + "&ci=" + Contact.ContactID + "\">" + url + "ua.aspx?co=" + Contact.Code + "&ci=" + Contact.ContactID + "</a>");
            MessageLabel.InnerHtml = softtext;
            ActivPanel.Visible = false;
            MessageInfo.Visible = true;
        }
        
        protected void DeleteButton_Click(object sender, EventArgs e)
        {            
            // Status "9" is saved. The OutLabel text is then written with InnerText, so it shows
            // as plain text.
            Contact.ContactStatus = "9";
            Contact.Save();
            CULabelling.LoadByName("user_reg_doi2");
            MessageLabel.InnerText = CULabelling.Fields["OutLabel"].Value;
            ActivPanel.Visible = false;
            MessageInfo.Visible = true;
        }
    }
}
