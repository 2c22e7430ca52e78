/*
 * Renders a newsletter profile-link request form. The visitor enters an email address and, when
 * enabled, a captcha; if a matching contact exists, a notification email is sent and a
 * confirmation text replaces the form. Page_Load fills the labels and sets captcha visibility from
 * content label sets named by a prefix plus FormLabel. Because it runs before button events, the
 * tooltip suffix and captcha row it sets are already in place when butSave_Click calls
 * __HandleRequest. __HandleRequest configures and runs the validators, and butSave_Click then
 * looks the contact up by email and either sends the message or marks the email field invalid.
 * Exceptions during sending are kept in the message exposed by _DebugMessage.
 */
using System;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

namespace Renmenex.PublicForms.UI
{
public class NLProfilLink : System.Web.UI.UserControl

{

    #region Variablen

    //Datenbankzugriffe initialisieren
    protected Renmenex.ContentUpdate.Field clsCULabelling; 
    protected Renmenex.Contact.Labelling clsDBLabelling;
    protected Renmenex.Contact.Contact clsContact;

    

    //Labels aus dem Markup
    public string FormLabel;
    /// <summary>
    /// Language code passed to every label set load; it is 0 unless the hosting page assigns it.
    /// </summary>
    public int FormLang = 0;
    private int FormularID;
    
    /// <summary>
    /// Suffix appended to every validator tooltip; it stays empty until __HandleLabels reads
    /// AdviceToolTipLabel.
    /// </summary>
    private string _mRequired = "";
    /// <summary>
    /// Holds the message of the last exception caught in butSave_Click, readable through
    /// _DebugMessage.
    /// </summary>
    private string gsDebugMessage = "";

    //Steuerelemente aus dem Markup
    protected ValidationSummary ValidationSummary1;
    protected HtmlGenericControl fsFormular;
    protected Label EmailLabel;
    protected Literal lblEmail;
    protected RequiredFieldValidator rfvEmail;
    protected RegularExpressionValidator revEmail;
    protected TextBox txbEmail;
    protected HtmlGenericControl rowCaptcha;
    protected Label CaptchaLabel;
    protected Literal lblCaptcha;
    protected RequiredFieldValidator rfvCaptcha;
    protected TextBox txbCaptcha;
    protected HtmlGenericControl lblText;
    protected Button butSave;
    protected Button butClear;

    #endregion

    #region EventHandler

    protected void Page_Load(object sender, System.EventArgs e)
    {
        // A hidden control skips parsing and label loading entirely.
        if (!Visible) return;        
        // Convert.ToInt32 gives 0 for a null FormLabel and throws FormatException for non-numeric
        // text, so FormLabel must be a numeric form id such as "12". That id also forms the label
        // set names, e.g. "nl_ProfilLink_B_12".
        FormularID = Convert.ToInt32(FormLabel);        

        //Captcha nur anzeigen wenn im Backend aktiviert
        rowCaptcha.Visible = false;

        __HandleLabels();
    }

    protected void butSave_Click(object sender, System.EventArgs e)
    {
        // Parameter setzen
        __HandleRequest();
        // Page.IsValid also reflects a captcha validator forced invalid in __HandleRequest on a
        // mismatch.
        if (this.Page.IsValid)
        {
            Renmenex.MessageHandler.SendMessage NewsletterMessage = new Renmenex.MessageHandler.SendMessage();
            Address clsSearchAddress = new Address();

            TextBox txbInputAdviceEmail = (TextBox)this.FindControl("txbEmail");
            clsCULabelling = new Renmenex.ContentUpdate.Field();
            clsCULabelling.LanguageCode = FormLang;
            // The common label set supplies the form URL that goes into both the message body and
            // the Form tag.
            clsCULabelling.LoadByName("nl_common_A_" + FormLabel);
            string strMessageUrl = clsCULabelling.Fields["formularurl"].Plaintext;
            clsContact = new Renmenex.Contact.Contact();
            clsContact.Email = txbInputAdviceEmail.Text;
            clsContact.ContactStatus = "";
            // Search runs with the typed email and a cleared ContactStatus; the found contact's
            // fields, including ContactID, are read afterwards.
            clsContact.Search();
            try
            {
                // A non-empty ContactID after Search counts as a match; an empty one goes to the
                // else branch, which reports the problem through the email validator.
                if (!clsContact.ContactID.Equals(""))
                {
                    clsCULabelling.LoadByName("nl_notification_B_" + FormLabel);
                    NewsletterMessage.Sender = clsCULabelling.Fields["Sender"].Plaintext;
                    NewsletterMessage.SenderAlias = clsCULabelling.Fields["Alias"].Plaintext;
                    NewsletterMessage.Recipient = clsContact.Email;
                    NewsletterMessage.RecipientAlias = "";
                    NewsletterMessage.Subject = clsCULabelling.Fields["Subject"].Plaintext;
                    string strEmailMessage = clsCULabelling.Fields["Text"].Plaintext;
                    NewsletterMessage.Body = clsSearchAddress.ReplaceContact(clsContact, strEmailMessage, strMessageUrl, FormLabel);
                    // For example, URL "x/" and FormLabel "12" give "ProfilLink x/FormId:12", with
                    // no separator before FormId.
                    NewsletterMessage.Form = "ProfilLink " + strMessageUrl + "FormId:" + FormLabel;
                    NewsletterMessage.ContactID = Convert.ToInt32(clsContact.ContactID);
                    NewsletterMessage.LanguageID = Convert.ToInt32(clsContact.LanguageID);
                    NewsletterMessage.IsSavedToDB = true;
                    NewsletterMessage.ConnString = Renmenex.Contact.DB.Connection;
                    NewsletterMessage.Send();
                    // After sending, the B set is reloaded for the confirmation text, and the
                    // form, buttons and summary are hidden so that only this text remains.
                    clsCULabelling.LoadByName("nl_ProfilLink_B_" + FormLabel);
                    this.lblText.InnerHtml = clsCULabelling.Fields["InformationEmailExistent"].Value;
                    butSave.Visible = false;
                    butClear.Visible = false;
                    this.fsFormular.Visible = false;
                    ValidationSummary1.Visible = false;
                }
                else
                {
                    clsCULabelling = new Renmenex.ContentUpdate.Field();
                    clsCULabelling.LanguageCode = FormLang;
                    clsCULabelling.LoadByName("nl_ProfilLink_B_" + FormLabel);
                    RequiredFieldValidator vldPasswordRequired = (RequiredFieldValidator)this.FindControl("rfvEmail");
                    txbInputAdviceEmail = (TextBox)this.FindControl("txbEmail");
                    // Forcing IsValid false makes the summary show this message even though the
                    // field is filled. Asterisks are stripped from the label text, so "Email*"
                    // becomes "Email".
                    vldPasswordRequired.IsValid = false;
                    vldPasswordRequired.Enabled = true;
                    vldPasswordRequired.ErrorMessage = clsCULabelling.Fields["TextFieldInput"].Value.Replace("*", "");
                    vldPasswordRequired.CssClass = "validation";
                    vldPasswordRequired.ToolTip = vldPasswordRequired.ErrorMessage + this._mRequired;                    
                    txbInputAdviceEmail.CssClass = "validation";
                }
            }
            catch (Exception Ex)
            {
                // Any failure while sending or reading labels is swallowed, the page renders as it
                // stands, and the text is kept for _DebugMessage.
                gsDebugMessage = Ex.Message;
            }
        }
    }
    
    protected void butClear_Click(object sender, System.EventArgs e)
    {
        // Redirecting to the same absolute URL starts a fresh GET, which drops the posted values
        // and validation state.
        Response.Redirect(Request.Url.AbsoluteUri);
    }

    #endregion

    #region Methoden

    /// <summary>
    /// Sets both validators' messages and tooltips from the B label set, runs the email validator,
    /// and compares the captcha with the value stored in the session.
    /// </summary>
    private void __HandleRequest()
    {
        clsCULabelling = new Renmenex.ContentUpdate.Field();
        clsCULabelling.LanguageCode = FormLang;
        clsCULabelling.LoadByName("nl_ProfilLink_B_" + FormLabel);
        RequiredFieldValidator vldEmailRequired = (RequiredFieldValidator)this.FindControl("rfvEmail");
        RequiredFieldValidator vldCaptcha = (RequiredFieldValidator)this.FindControl("rfvCaptcha");
        TextBox txbInputAdviceEmail = (TextBox)this.FindControl("txbEmail");
        TextBox txbInputAdviceCaptcha = (TextBox)this.FindControl("txbCaptcha");
        vldEmailRequired.Enabled = true;
        vldEmailRequired.ErrorMessage = clsCULabelling.Fields["AdivceEmailLabel"].Value.Replace("*", ""); ;
        vldEmailRequired.CssClass = "validation";
        vldEmailRequired.ToolTip = vldEmailRequired.ErrorMessage + this._mRequired;

        vldCaptcha.Enabled = true;
        vldCaptcha.ErrorMessage = clsCULabelling.Fields["AdviceCaptchaLabel"].Value.Replace("*", "");
        vldCaptcha.CssClass = "validation";
        vldCaptcha.ToolTip = vldCaptcha.ErrorMessage + this._mRequired;
        txbInputAdviceEmail.CssClass = "validation";
        txbInputAdviceCaptcha.CssClass = "validation";
        if (vldEmailRequired != null)
            vldEmailRequired.Validate();
        if (this.rowCaptcha.Visible && vldCaptcha != null)
            vldCaptcha.Validate();
        // The captcha must equal Session["CUCaptchaText"] exactly, case included. A missing
        // session value fails as well, and the box is emptied so a new code must be typed.
        if (this.rowCaptcha.Visible && (Session["CUCaptchaText"] == null || !txbInputAdviceCaptcha.Text.Equals(Session["CUCaptchaText"].ToString())))
        {
            vldCaptcha.IsValid = false;            
            txbInputAdviceCaptcha.Text = string.Empty;
        }
    }   

    /// <summary>
    /// Loads the A set for the intro text, then the B set for buttons, field labels, the captcha
    /// switch and the tooltip suffix. Each LoadByName replaces what Fields returns, so every read
    /// must follow its matching load.
    /// </summary>
    private void __HandleLabels()
    {
        clsCULabelling = new Renmenex.ContentUpdate.Field();
        clsDBLabelling= new Renmenex.Contact.Labelling(FormLang.ToString());
        clsCULabelling.LanguageCode = FormLang;
        clsCULabelling.LoadByName("nl_ProfilLink_A_" + FormLabel);
        lblText.InnerHtml = clsCULabelling.Fields["TextLabel"].Value;
        clsCULabelling.LoadByName("nl_ProfilLink_B_" + FormLabel);
        butSave.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(clsCULabelling.Fields["SaveButton"].Value, true);
        butSave.ToolTip = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(clsCULabelling.Fields["SaveButton"].Value, true);
        butClear.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(clsCULabelling.Fields["CancelButton"].Value, true);
        butClear.ToolTip = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(clsCULabelling.Fields["CancelButton"].Value, true);
        // The asterisk span marks the field as required and is raw HTML, which the Literal renders
        // unencoded.
        this.lblEmail.Text = clsCULabelling.Fields["InputEmail"].Value + "<span class=\"validation\">*</span>";
        this.lblCaptcha.Text = clsCULabelling.Fields["InputCaptcha"].Value + "<span class=\"validation\">*</span>";
        if (clsCULabelling.Fields["ActivateCaptcha"].Value.Equals("1"))
            this.rowCaptcha.Visible = true;
        ValidationSummary1.HeaderText = clsCULabelling.Fields["AdviceHeaderText"].Value;
        this._mRequired = clsCULabelling.Fields["AdviceToolTipLabel"].Value;
    }

    #endregion

    #region Properties

    /// <summary>
    /// Exposes the last caught exception message to the hosting page and can also be written from
    /// outside.
    /// </summary>
    public string _DebugMessage
    {
        get { return gsDebugMessage; }
        set { gsDebugMessage = value; }
    }

    #endregion
}
}
