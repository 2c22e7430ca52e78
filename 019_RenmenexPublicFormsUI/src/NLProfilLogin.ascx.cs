/*
 * Renders a newsletter profile login form in which the visitor enters a password and captcha for
 * the contact given by ContactID. Page_Load shows the captcha row and fills the labels from
 * content label sets and the contact labelling. Because it runs before button events, the tooltip
 * suffix it stores is ready when butSave_Click calls __HandleRequest. A successful login stores
 * the updated session state and reloads the page; a failed one clears the captcha and forces the
 * password validator to show its message. Exceptions in the login path go to the message exposed
 * by _DebugMessage.
 */
using System;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

namespace Renmenex.PublicForms.UI
{
public class NLProfilLogin : System.Web.UI.UserControl

{

    #region Variablen

    //Datenbankzugriffe initialisieren
    protected Renmenex.ContentUpdate.Field clsCULabelling; 
    protected Renmenex.Contact.Labelling clsDBLabelling;
    protected Renmenex.Contact.Contact clsContact;

    

    //Labels aus dem Markup
    public string FormLabel;
    public int FormLang = 0;
    /// <summary>
    /// Id of the contact whose email is used for login. The control never reads it from the
    /// request, so the hosting page must assign it before a save click.
    /// </summary>
    public string ContactID;
    private int FormularID;
    
    private string _mRequired = "";
    private string gsDebugMessage = "";

    //Steuerelemente aus dem Markup
    protected ValidationSummary ValidationSummary1;
    protected HtmlGenericControl fsFormular;
    protected Label PasswordLabel;
    protected Literal lblPassword;
    protected RequiredFieldValidator rfvPassword;
    protected TextBox txbPassword;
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
        if (!Visible) return;        
        FormularID = Convert.ToInt32(FormLabel);        

        // The captcha row starts visible on every load, so the ActivateCaptcha check in
        // __HandleLabels cannot hide it, and __HandleRequest always compares the captcha.
        rowCaptcha.Visible = true;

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
            TextBox txbLoginPassword = (TextBox)this.FindControl("txbPassword");
            clsCULabelling = new Renmenex.ContentUpdate.Field();          
            clsCULabelling.LanguageCode = FormLang;
            clsCULabelling.LoadByName("nl_common_A_" + FormLabel);
            string strMessageUrl = clsCULabelling.Fields["formularurl"].Plaintext;
            try
            {
                // The session state object is changed in place and written back to the session
                // only after a successful login.
                Renmenex.SessionState.CUSessionState clsSessionStates = (Renmenex.SessionState.CUSessionState)Session["CUSessionState"];               
                clsContact = new Renmenex.Contact.Contact(ContactID);
                clsSessionStates._LoginUserEmail = clsContact.Email;
                // The email comes from the stored contact, not from the form, so the password is
                // the only login value the user types.
                clsSessionStates._LoginUserPassword = txbLoginPassword.Text;  
                if (System.Web.HttpContext.Current.Request.UserHostAddress != null)
                    clsSessionStates._LoginUserHostAddress = System.Web.HttpContext.Current.Request.UserHostAddress.ToString();
                if (clsSessionStates.__LoginByEmail())
                {
                    Session["CUSessionState"] = clsSessionStates;
                    // Passing false keeps the redirect from ending the response with a
                    // ThreadAbortException, which the catch below would otherwise swallow.
                    Response.Redirect(Request.Url.ToString(), false);
                }
                else
                {
                    TextBox txbInputCaptcha = (TextBox)this.FindControl("txbCaptcha");
                    // A failed attempt clears the captcha so it must be typed again. The password
                    // validator is then forced invalid with the AdvicePasswordLabel text,
                    // asterisks removed.
                    txbInputCaptcha.Text = string.Empty;
                    clsCULabelling = new Renmenex.ContentUpdate.Field();
                    clsCULabelling.LanguageCode = FormLang;
                    clsCULabelling.LoadByName("nl_ProfilLogin_B_" + FormLabel);
                    RequiredFieldValidator vldPasswordRequired = (RequiredFieldValidator)this.FindControl("rfvPassword");
                    vldPasswordRequired.IsValid = false;
                    vldPasswordRequired.Enabled = true;
                    vldPasswordRequired.ErrorMessage = clsCULabelling.Fields["AdvicePasswordLabel"].Value.Replace("*", "");
                    vldPasswordRequired.CssClass = "validation";
                    vldPasswordRequired.ToolTip = vldPasswordRequired.ErrorMessage + this._mRequired;
                    txbLoginPassword.CssClass = "validation";
                }
            }
            catch (Exception Ex)
            {
                // Errors are swallowed and the page renders as it stands; the message stays
                // readable through _DebugMessage.
                gsDebugMessage = Ex.Message;
            }
        }
    }

    protected void butClear_Click(object sender, System.EventArgs e)
    {
        // A redirect to the same URL issues a fresh GET, which discards the typed password and the
        // validation state.
        Response.Redirect(Request.Url.AbsoluteUri);
    }

    #endregion

    #region Methoden

    /// <summary>
    /// Sets messages and tooltips for both validators from the B label set, runs the password
    /// validator, and checks the captcha against the session value.
    /// </summary>
    private void __HandleRequest()
    {
        clsCULabelling = new Renmenex.ContentUpdate.Field();
        clsCULabelling.LanguageCode = FormLang;
        clsCULabelling.LoadByName("nl_ProfilLogin_B_" + FormLabel);
        RequiredFieldValidator vldPasswordRequired = (RequiredFieldValidator)this.FindControl("rfvPassword");
        RequiredFieldValidator vldCaptcha = (RequiredFieldValidator)this.FindControl("rfvCaptcha");
        TextBox txbInputAdvicePassword = (TextBox)this.FindControl("txbPassword");
        TextBox txbInputAdviceCaptcha = (TextBox)this.FindControl("txbCaptcha");
        vldPasswordRequired.Enabled = true;
        vldPasswordRequired.ErrorMessage = clsCULabelling.Fields["AdvicePasswordLabel"].Value.Replace("*", ""); ;
        vldPasswordRequired.CssClass = "validation";
        vldPasswordRequired.ToolTip = vldPasswordRequired.ErrorMessage + this._mRequired;

        vldCaptcha.Enabled = true;
        vldCaptcha.ErrorMessage = clsCULabelling.Fields["AdviceCaptchaLabel"].Value.Replace("*", "");
        vldCaptcha.CssClass = "validation";
        vldCaptcha.ToolTip = vldCaptcha.ErrorMessage + this._mRequired;
        txbInputAdvicePassword.CssClass = "validation";
        txbInputAdviceCaptcha.CssClass = "validation";
        if (vldPasswordRequired != null)
            vldPasswordRequired.Validate();
        // Requires an exact, case-sensitive match with Session["CUCaptchaText"]. A missing session
        // value fails too, and the box is emptied.
        if (this.rowCaptcha.Visible && (Session["CUCaptchaText"] == null || !txbInputAdviceCaptcha.Text.Equals(Session["CUCaptchaText"].ToString())))
        {
            vldCaptcha.IsValid = false;
            txbInputAdviceCaptcha.Text = string.Empty;
        }
    }    

    /// <summary>
    /// The A set supplies the intro text and the B set the buttons, captcha switch, header and
    /// tooltip suffix. The field labels come from the contact labelling by key in FormLang.
    /// </summary>
    private void __HandleLabels()
    {
        clsCULabelling = new Renmenex.ContentUpdate.Field();
        clsDBLabelling = new Renmenex.Contact.Labelling(FormLang.ToString());
        clsCULabelling.LanguageCode = FormLang;
        clsCULabelling.LoadByName("nl_ProfilLogin_A_" + FormLabel);
        lblText.InnerHtml = clsCULabelling.Fields["TextLabel"].Value;
        clsCULabelling.LoadByName("nl_ProfilLogin_B_" + FormLabel);
        butSave.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(clsCULabelling.Fields["SaveButton"].Value, true);
        butSave.ToolTip = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(clsCULabelling.Fields["SaveButton"].Value, true);
        butClear.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(clsCULabelling.Fields["CancelButton"].Value, true);
        butClear.ToolTip = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(clsCULabelling.Fields["CancelButton"].Value, true);
        // The span adds a required marker as raw HTML, which the Literal renders unencoded.
        lblPassword.Text = clsDBLabelling.GetString("Password") + "<span class=\"validation\">*</span>";
        lblCaptcha.Text = clsDBLabelling.GetString("Captcha") + "<span class=\"validation\">*</span>";
        if (clsCULabelling.Fields["ActivateCaptcha"].Value.Equals("1"))
            this.rowCaptcha.Visible = true;
        ValidationSummary1.HeaderText = clsCULabelling.Fields["AdviceHeaderText"].Value;
        this._mRequired = clsCULabelling.Fields["AdviceToolTipLabel"].Value;
    }

    #endregion

    #region Properties

    /// <summary>
    /// Exposes the last exception message caught in butSave_Click and can also be written from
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
