/*
 * Lets a contact change a newsletter login password, or set a new one through a hash link without
 * giving the old one. Page_Load fills texts from label sets named by a prefix plus FormLabel,
 * decides whether the captcha row is shown and switches to hash mode when ContactHash is given. On
 * save, __HandleRequest sets up and runs the validators and the password rules. butSave_Click then
 * stores the password either through the form-specific login reset or on the contact, and replaces
 * the inputs with a confirmation message and an optional back link. butClear_Click reloads the
 * page.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Renmenex.ContentUpdate;
using Renmenex.Contact;
using Renmenex.PublicForms.UI;

namespace Renmenex.PublicForms.UI
{
public class NLPassword : System.Web.UI.UserControl
{
    #region Implementierung

    #region Instanzen

    protected ContentUpdate.Language   CULanguage;
    protected ContentUpdate.Languages  CULanguages;
    protected ContentUpdate.Field       clsCULabelling;

    protected Renmenex.Contact.Labelling    clsDBLabelling;
    protected Renmenex.Contact.Formfield    Formfield;

    protected Renmenex.Contact.Contact    clsContact;

    protected DataSet DSContact;
    protected DataSet DSVisibleFields;
    protected DataSet DSObligatoryFields;
    protected DataSet DSHiddenFields;

    protected RangeValidator rvaSalutationID;
    protected HtmlTable tblPerson;

    /// <summary>
    /// Set by the hosting page before Page_Load reads them. FormLabel must be a numeric string,
    /// because it becomes FormularID and also ends every label-set name. ContactHash and
    /// NLDeliveryID are compared with Equals, so they must not be null.
    /// </summary>
    public string FormLabel;
    public int FormLang;
    public string NLDeliveryID;
    public string NotificationDeliveryID;
    public string ContactID;
    public string ContactHash;

    protected int FormularID;

    protected HtmlGenericControl TextLabel;
    protected HtmlGenericControl MessageInfo;
    protected ValidationSummary ValidationSummary1;

    protected HtmlGenericControl rowPasswordOld;
    protected Label PasswordOldLabel;
    protected Literal lblPasswordOld;
    protected RequiredFieldValidator rfvPasswordOld;
    protected TextBox txbPasswordOld;

    protected HtmlGenericControl rowPasswordNew;
    protected Label PasswordNewLabel;
    protected Literal lblPasswordNew;
    protected RequiredFieldValidator rfvPasswordNew;
    protected TextBox txbPasswordNew;

    protected HtmlGenericControl rowPasswordControl;
    protected Label PasswordControlLabel;
    protected Literal lblPasswordControl;
    protected RequiredFieldValidator rfvPasswordControl;
    protected TextBox txbPasswordControl;

    protected HtmlGenericControl rowCaptcha;
    protected Label CaptchaLabel;
    protected Literal lblCaptcha;
    protected RequiredFieldValidator rfvCaptcha;
    protected TextBox txbCaptcha;

    protected Button butSave;
    protected Button butClear;

    private Utility Utility = new Utility();
    private UtilityCheck UtilityCheck = new UtilityCheck();
    /// <summary>
    /// Page_Load sets _tCheckHash when a hash is supplied, and it makes __HandleRequest skip the
    /// old-password comparison. _mRequired holds the suffix added to every validator tooltip.
    /// </summary>
    protected bool _tCheckHash = false;
    private string _mRequired = "";
    #endregion Instanzen
    #region Events


    protected void Page_Load(Object sender, EventArgs e)
    {
        // A hidden control skips all loading and leaves these fields unset.
        if (!Visible) return;

        // The captcha row starts hidden and is shown only when the B set's ActivateCaptcha field
        // is "1". __HandleRequest checks the captcha only while this row is visible.
        rowCaptcha.Visible = false;

        clsCULabelling = new ContentUpdate.Field();

        clsContact = new Renmenex.Contact.Contact(ContactID);



        clsDBLabelling = new Renmenex.Contact.Labelling(FormLang.ToString());
        Formfield = new Renmenex.Contact.Formfield();

        FormularID = Convert.ToInt32(FormLabel);

        // Intro Text

        clsCULabelling.LanguageCode = FormLang;
        // The A set supplies the intro. The B set supplies the buttons, the validation header and
        // the captcha switch. The database labelling supplies the field captions in FormLang.
        clsCULabelling.LoadByName("nl_password_A_" + FormLabel);
        TextLabel.InnerHtml = clsCULabelling.Fields["IntroLabel"].Value;


        // Headline + Untertitel + Button + Footline

        clsCULabelling.LoadByName("nl_password_B_" + FormLabel);

        //Button
        butSave.Text = clsCULabelling.Fields["SaveButton"].Value.EditorReplaceUmlaut(true);
        butSave.ToolTip = clsCULabelling.Fields["SaveButton"].Value.EditorReplaceUmlaut(true);
        butClear.Text = clsCULabelling.Fields["CancelButton"].Value.EditorReplaceUmlaut(true);
        butClear.ToolTip = clsCULabelling.Fields["CancelButton"].Value.EditorReplaceUmlaut(true);

        lblPasswordOld.Text = clsDBLabelling.GetString("PasswordOldLabel");
        lblPasswordNew.Text = clsDBLabelling.GetString("PasswordNewLabel");
        lblPasswordControl.Text = clsDBLabelling.GetString("PasswordControlLabel");
        lblCaptcha.Text = clsDBLabelling.GetString("Captcha") + "<span class=\"validation\">*</span>";


        ValidationSummary1.HeaderText = clsCULabelling.Fields["AdviceHeaderText"].Value;


        _mRequired = clsCULabelling.Fields["AdviceToolTipLabel"].Value;


        if (clsCULabelling.Fields["ActivateCaptcha"].Value.Equals("1"))
            rowCaptcha.Visible = true;


        // A non-empty ContactHash switches to hash mode: the old-password row is hidden and the
        // intro comes from the D set. A hash that does not match the contact redirects to er.aspx
        // and ends the response.
        if(!ContactHash.Equals(""))
        {

            rowPasswordOld.Visible = false;

            clsCULabelling.LoadByName("nl_password_D_" + FormLabel);
            TextLabel.InnerHtml = clsCULabelling.Fields["IntroLabel"].Value;

            _tCheckHash = true;
            string tHashChk = clsContact.GetContactHash();

            if (!clsContact.CheckContactHash(ContactHash))
                Response.Redirect("er.aspx",true);


        }

        // For a delivery ID other than "0" that passes the check, the first load records a click
        // with the disclaimer text from nl_common_A; postbacks do not.
        if (!NLDeliveryID.Equals("0"))
        {
            if (UtilityCheck.CheckNewsletterDeliveryID(NLDeliveryID))
            {

                //Disclaimer
                clsCULabelling.LoadByName("nl_common_A_" + FormLabel);


                //Letztes Klickdatum speichern
                if (!Page.IsPostBack)
                    Utility.SaveDeliveryClick(NLDeliveryID, "-19", ContactID, "109", clsCULabelling.Fields["Disclaimer"].Value, Renmenex.PublicForms.UI.Utility.IsAdminClick(Request));

            }
        }
    }


    #region Methodenimplementierungen

    /// <summary>
    /// Sets up the four required-field validators from the B set, runs them, then applies the C-set
    /// password rules. Only the first failing rule is reported, always through rfvPasswordControl:
    /// the old password differs from the contact's (skipped in hash mode), the new one is outside 6
    /// to 50 characters inclusive, or the new one and its confirmation differ. Example: a
    /// five-character new password with the right old one gets PasswordInvalid even if the
    /// confirmation also differs.
    /// </summary>
    private void __HandleRequest()
    {

        clsCULabelling = new ContentUpdate.Field();
        clsCULabelling.LanguageCode = FormLang;

        RequiredFieldValidator rfvPasswordOld = (RequiredFieldValidator)FindControl("rfvPasswordOld");
        RequiredFieldValidator rfvPasswordNew = (RequiredFieldValidator)FindControl("rfvPasswordNew");
        RequiredFieldValidator rfvPasswordControl = (RequiredFieldValidator)FindControl("rfvPasswordControl");
        RequiredFieldValidator rfvCaptcha = (RequiredFieldValidator)FindControl("rfvCaptcha");

        clsCULabelling.LoadByName("nl_password_B_" + FormLabel);

        rfvPasswordOld.Enabled = true;
        // Asterisks are stripped from each message, and the tooltip is the message plus the suffix
        // loaded in Page_Load.
        rfvPasswordOld.ErrorMessage = clsCULabelling.Fields["AdvicePasswordOldLabel"].Value.Replace("*", "");
        rfvPasswordOld.CssClass = "validation";
        rfvPasswordOld.ToolTip = rfvPasswordOld.ErrorMessage + _mRequired;

        rfvPasswordNew.Enabled = true;
        rfvPasswordNew.ErrorMessage = clsCULabelling.Fields["AdvicePasswordNewLabel"].Value.Replace("*", "");
        rfvPasswordNew.CssClass = "validation";
        rfvPasswordNew.ToolTip = rfvPasswordNew.ErrorMessage + _mRequired;

        rfvPasswordControl.Enabled = true;
        rfvPasswordControl.ErrorMessage = clsCULabelling.Fields["AdvicePasswordControlLabel"].Value.Replace("*", "");
        rfvPasswordControl.CssClass = "validation";
        rfvPasswordControl.ToolTip = rfvPasswordControl.ErrorMessage + _mRequired;

        rfvCaptcha.Enabled = true;
        rfvCaptcha.ErrorMessage = clsCULabelling.Fields["AdviceCaptchaLabel"].Value.Replace("*", "");
        rfvCaptcha.CssClass = "validation";
        rfvCaptcha.ToolTip = rfvCaptcha.ErrorMessage + _mRequired;

        if (rfvPasswordOld != null) rfvPasswordOld.Validate();
        if (rfvPasswordNew != null) rfvPasswordNew.Validate();
        if (rfvPasswordControl != null) rfvPasswordControl.Validate();

        clsCULabelling.LoadByName("nl_password_C_" + FormLabel);


        if (!clsContact.Password.Equals(txbPasswordOld.Text) && !_tCheckHash)
        {

            rfvPasswordControl.Enabled = true;
            rfvPasswordControl.ErrorMessage = clsCULabelling.Fields["PasswordOldWrong"].Value.Replace("*", "");
            rfvPasswordControl.IsValid = false;
        }
        else if (txbPasswordNew.Text.Length < 6 || txbPasswordNew.Text.Length > 50)
        {
            rfvPasswordControl.Enabled = true;
            rfvPasswordControl.ErrorMessage = clsCULabelling.Fields["PasswordInvalid"].Value.Replace("*", "");
            rfvPasswordControl.IsValid = false;
        }
        else if (!txbPasswordNew.Text.Equals(txbPasswordControl.Text))
        {
            rfvPasswordControl.Enabled = true;
            rfvPasswordControl.ErrorMessage = clsCULabelling.Fields["PasswordUnlike"].Value.Replace("*", "");
            rfvPasswordControl.IsValid = false;
        }

        if (rowCaptcha.Visible && rfvCaptcha != null) rfvCaptcha.Validate();

        // The captcha must equal the text in Session["CUCaptchaText"] exactly, case included; a
        // missing session value becomes an empty string. On a mismatch the box is cleared, so a
        // new entry is needed.
        if (rowCaptcha.Visible && !txbCaptcha.Text.Equals(Convert.ToString(Session["CUCaptchaText"])))
        {
            rfvCaptcha.IsValid = false;
            txbCaptcha.Text = string.Empty;
        }
     }

    /// <summary>
    /// Page_Load runs before this handler on every postback, so clsContact, _tCheckHash, _mRequired
    /// and the captcha row's visibility are already set when __HandleRequest reads them.
    /// </summary>
    public void butSave_Click(Object sender, EventArgs e)
    {

        __HandleRequest();

        if (this.Page.IsValid)
        {
            var tFormfield = new Formfield();

            // A form with its own password gets the new one only through ResetContactLoginForm.
            // Otherwise the password is stored on the contact and the reset is called with an
            // empty password.
            if (tFormfield.IsDifferentPasswordInForm(FormularID))
            {
                ContentUpdate.UtilCommon.ResetContactLoginForm(ContactID, FormularID.ToString(), txbPasswordNew.Text);
            }
            else
            {
                clsContact.Password = txbPasswordNew.Text;
                clsContact.Save();
                ContentUpdate.UtilCommon.ResetContactLoginForm(ContactID, FormularID.ToString(), string.Empty);
            }

            // On success every input row and both buttons are hidden, so the message stands in
            // place of the form.
            rowPasswordOld.Visible = false;
            rowPasswordNew.Visible = false;
            rowPasswordControl.Visible = false;
            rowCaptcha.Visible = false;

            butSave.Visible = false;
            butClear.Visible = false;

            clsCULabelling = new ContentUpdate.Field();
            clsCULabelling.LanguageCode = FormLang;
            clsCULabelling.LoadByName("nl_password_C_" + FormLabel);

            MessageInfo.Visible = true;
            MessageInfo.InnerHtml = clsCULabelling.Fields["PasswordSave"].Value;

            //replace ETags in MessageInfo
            Address tAddress = new Address();
            // The base URL passed to placeholder replacement is the request URL cut five
            // characters before ".aspx": for a path ending in "abcde.aspx" the result ends just
            // before "abcde". The URL must contain ".aspx", since IndexOf returns -1 otherwise and
            // Substring then throws.
            string tURL = Request.Url.ToString();
            int tPos = tURL.IndexOf(".aspx");
            tURL = tURL.Substring(0, tPos - 5);
            MessageInfo.InnerHtml = tAddress.ReplaceContactLite(clsContact, MessageInfo.InnerHtml, tURL, FormLabel);

            //Link zurück zum Anmeldeformular

            clsCULabelling.LoadByName("nl_Password_B_" + FormLabel);
            // The back link is added only when the B set has a BackToForm page child and
            // GetLinkInfo returns a non-empty href. GetLinkInfo also fills the link text through
            // its ref parameter. The link passes the href to a client-side backToForm function.
            ContentUpdate.Obj tBackToForm = clsCULabelling.GetDirectChildObjects(ContentUpdate.ClassName.Page).FindByObjName("BackToForm");
            string tLinkText = string.Empty;
            string tLinkHref = tBackToForm != null ? ContentUpdate.UtilCommon.GetLinkInfo(tBackToForm.Id, ref tLinkText, false, true) : string.Empty;
            MessageInfo.InnerHtml = string.IsNullOrEmpty(tLinkHref)
                                        ? MessageInfo.InnerHtml
                                        : string.Format(
                                            "{0}<p class='pwd-back-form'><a href=\"javascript:backToForm('{1}')\">{2}</a></p>",
                                            MessageInfo.InnerHtml,
                                            tLinkHref,
                                            tLinkText);
        }
    }


    protected void butClear_Click(Object sender, EventArgs e)
    {

        // Redirecting to the same URL issues a fresh GET, which drops entered values and shows the
        // form anew.
        Response.Redirect(Request.Url.AbsoluteUri);
    }

    #endregion Methodenimplementierungen

    #endregion Events

    #endregion Implementierung
}
}
