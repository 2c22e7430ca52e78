/*
 * Serves a profile page where the contact identified by Utility.UserID(Request) sees their stored
 * contact, address and person details as text and can change their password, username and UI and
 * content languages. Page_Load resolves the UI language id, builds two label sources from it, and
 * sets the tab bar and all captions on every request. Only the first request also loads the
 * contact details, fills both language lists and then preselects the stored values. Each save
 * handler writes one column set of that contact's CU_CONTACT row and reports the outcome through
 * lblMsgInfo. The username and password handlers also queue a focus script when they fail.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

using Renmenex.ContentUpdate;
using Renmenex.Contact;
using Renmenex.Contact.UI;
using Renmenex.Labelling;


using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Contact.UI.Address
{
    public class ChangePassword : System.Web.UI.Page
    {
        /// <summary>
        /// Label source built from the numeric language id; supplies the tab caption, the password,
        /// username and language panel captions, and every lblMsgInfo message.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// Second label source, built from the same id passed as a string; SetLabelling uses it
        /// only for the contact, address and person panel captions.
        /// </summary>
        protected Labelling LocRM;
        protected HtmlForm form1;
        protected HtmlHead Head1;
        protected controls.TabBar Tabbar;
        protected HtmlGenericControl ChangePasswordLabel;
        protected Literal lblNewPassword;
        protected HtmlInputPassword txbNewPassword;
        protected Literal lblConfirmNewPassword;
        protected HtmlInputPassword txbConfirmNewPassword;
        protected ImageButton imbSavePassword;
        protected Panel pnlChangePassword;
        protected HtmlGenericControl TitleLabel;
        protected Label lblMsgInfo;
        protected Panel pnlLanguage;
        protected HtmlGenericControl ChangeLanguageLabel;
        protected Literal lblGUILanguage;
        protected DropDownList ddGUILanguage;
        protected Literal lblContentLanguage;
        protected DropDownList ddContentLanguage;
        protected ImageButton imbSaveLanguage;
        protected Panel pnlChangeUsername;
        protected HtmlGenericControl ChangeUsernameLabel;
        protected Literal lblCurrentUsername;
        protected HtmlGenericControl spnCurrentUsername;
        protected Literal lblNewUsername;
        protected HtmlInputText txtNewUsername;
        protected ImageButton imbSaveUsername;
        protected Panel pnlContact;
        protected HtmlGenericControl ContactTitleLabel;
        protected Literal lblPhone;
        protected Literal lblEmail;
        protected HtmlGenericControl spnPhone;
        protected HtmlGenericControl spnEmail;
        protected Panel pnlAddress;
        protected HtmlGenericControl AddressTitleLabel;
        protected Literal lblAddress1;
        protected Literal lblAddress2;
        protected Literal lblPostBox;
        protected Literal lblCountryCode;
        protected Literal lblPostalCode;
        protected Literal lblCity;
        protected Literal lblRegion;
        protected Literal lblAdrDistrict;
        protected HtmlGenericControl spnAddress1;
        protected HtmlGenericControl spnAddress2;
        protected HtmlGenericControl spnPostBox;
        protected HtmlGenericControl spnCountryCode;
        protected HtmlGenericControl spnPostalCode;
        protected HtmlGenericControl spnCity;
        protected HtmlGenericControl spnRegion;
        protected HtmlGenericControl spnAdrDistrict;
        protected Panel pnlPerson;
        protected HtmlGenericControl PersonTitleLabel;
        protected Literal lblCompany;
        protected Literal lblSalutation;
        protected Literal lblSurName;
        protected Literal lblFirstName;
        protected Literal lblJob;
        protected HtmlGenericControl spnCompany;
        protected HtmlGenericControl spnSalutation;
        protected HtmlGenericControl spnSurName;
        protected HtmlGenericControl spnFirstName;
        protected HtmlGenericControl spnlJob;

        /// <summary>
        /// UI language id of the current identity, or 0 when reading it throws; LoadContact passes
        /// it on so the country name is loaded in that language.
        /// </summary>
        protected int MaskLanguage = 0;
        protected void Page_Load(object sender, EventArgs e)
        {
            // Reading Identity.UILanguageId can throw; any exception is swallowed and the page
            // falls back to language 0, so the label sources can still be built.
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            }
            catch
            {
                MaskLanguage = 0;
            }

            // Both label sources must exist before InitTabbar and SetLabelling, which read from
            // them on every request, postbacks included.
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            LocRM = new Labelling((MaskLanguage).ToString());
            InitTabbar();
            SetLabelling();
            // On a postback, calling BindLanguage and GetCurrentValue here would reset the
            // dropdowns to the stored values before imbSaveLanguage_Click reads the user's choice,
            // so data loading runs on the first request only.
            if (!this.Page.IsPostBack)
            {
                LoadContact(Renmenex.ContentUpdate.Utility.UserID(Request).ToString());
                // BindLanguage must run before GetCurrentValue, which can only select a stored
                // language id once the lists contain it.
                BindLanguage();
                GetCurrentValue();
            }
        }

        /// <summary>
        /// Fills both language dropdowns from one result: only rows with active = 1, ordered by
        /// language_id, showing name and carrying language_id as the item value.
        /// </summary>
        private void BindLanguage()
        {
            string strSQL = " SELECT name, language_id, dir FROM language WHERE active = 1 order by language_id";

            DataSet dsLanguage = new DataSet();
           
            dsLanguage = SqlHelper.ExecuteDataset(Renmenex.ContentUpdate.Utility.ConnString, CommandType.Text, strSQL);
            // When the query yields no table the lists stay empty, and GetCurrentValue's
            // FindByValue checks then skip both selections.
            if (dsLanguage.Tables.Count > 0)
            {
                this.ddGUILanguage.DataSource = dsLanguage.Tables[0];
                ddGUILanguage.DataTextField = "name";
                ddGUILanguage.DataValueField = "language_id";
                ddGUILanguage.DataBind();

                this.ddContentLanguage.DataSource = dsLanguage.Tables[0];
                ddContentLanguage.DataTextField = "name";
                ddContentLanguage.DataValueField = "language_id";
                ddContentLanguage.DataBind();
                
            }
        }
        /// <summary>
        /// Reads the contact's username and stored language ids, shows the username and preselects
        /// both dropdowns; if no CU_CONTACT row matches, nothing is changed.
        /// </summary>
        private void GetCurrentValue()
        {
            //Current Username
            string strSQL = " SELECT [username], [UILanguage_id] ,[ContentLanguage_id] FROM [CU_CONTACT] WHERE [contact_id]=@contact_id";

            SqlParameter[] Parameter = new SqlParameter[1];
            Parameter[0] = new SqlParameter("@contact_id", Renmenex.ContentUpdate.Utility.UserID(Request).ToString());
           
            using (SqlDataReader reader = SqlHelper.ExecuteReader(Renmenex.ContentUpdate.Utility.ConnString,CommandType.Text, strSQL, Parameter))
            {
                if (reader.Read())
                {
                     this.spnCurrentUsername.InnerText = reader["username"].ToString();
                     // The stored id is selected only when the list has an item with that value,
                     // because the list holds active languages only; an id missing from the list
                     // leaves the first item selected rather than raising an error from
                     // SelectedValue.
                     if (this.ddGUILanguage.Items.FindByValue(reader["UILanguage_id"].ToString()) != null)
                         this.ddGUILanguage.SelectedValue = reader["UILanguage_id"].ToString();
                     if (this.ddContentLanguage.Items.FindByValue(reader["ContentLanguage_id"].ToString()) != null)
                         this.ddContentLanguage.SelectedValue = reader["ContentLanguage_id"].ToString();
                }
            }
            
        }
        
        /// <summary>
        /// Builds a one-tab bar whose caption is the profile label and whose link forwards the
        /// request's ContactID query value; a missing value concatenates as an empty string.
        /// </summary>
        private void InitTabbar()
        {
            int intTabs = 1;
            string[] captions = new string[intTabs];
            string[] title = new string[intTabs];
            captions[0] = CULabelling.getString("ProfileLabel");
            title[0] = "../ChangePassword.aspx?ContactID=" + Request.QueryString["ContactID"];

            Tabbar.TabCaption = captions;
            Tabbar.TabLinks = title;
            Tabbar.Visible = true;
        }

        /// <summary>
        /// Sets every static caption; it runs on each request, before the postback check in
        /// Page_Load.
        /// </summary>
        private void SetLabelling()
        {
            
            this.TitleLabel.InnerText =CULabelling.getString("ProfileLabel");

            this.ChangePasswordLabel.InnerText =CULabelling.getString("ChangePasswordLabel");
            this.lblNewPassword.Text = CULabelling.getString("NewPasswordLabel");
            this.lblConfirmNewPassword.Text  = CULabelling.getString("ConfirmPasswordLabel");

 
            this.ChangeUsernameLabel.InnerText = CULabelling.getString("ChangeUsernameLabel");
            this.lblCurrentUsername.Text = CULabelling.getString("CurrentUsernameLabel");
            this.lblNewUsername.Text = CULabelling.getString("NewUsernameLabel");

            this.ChangeLanguageLabel.InnerText = CULabelling.getString("LanguageLabel");
            this.lblGUILanguage.Text = CULabelling.getString("UILanguageLabel");
            this.lblContentLanguage.Text = CULabelling.getString("ContentLanguageLabel");

            // The contact, address and person captions come from LocRM with plain resource keys,
            // unlike the panels above, which use CULabelling keys ending in Label.
            this.ContactTitleLabel.InnerText = LocRM.GetString("pnlContact");
            this.lblPhone.Text = LocRM.GetString("Phone");
            this.lblEmail.Text = LocRM.GetString("EMail");

            this.AddressTitleLabel.InnerText = LocRM.GetString("pnlAddress");
            this.lblAddress1.Text = LocRM.GetString("Address1");
            this.lblAddress2.Text = LocRM.GetString("Address2");
            this.lblPostBox.Text = LocRM.GetString("PostBox");
            this.lblCountryCode.Text = LocRM.GetString("CountryCode");
            this.lblPostalCode.Text = LocRM.GetString("PostalCode");
            this.lblCity.Text = LocRM.GetString("City");
            this.lblRegion.Text = LocRM.GetString("Region");
            this.lblAdrDistrict.Text = LocRM.GetString("adrDistrict");
            
            this.PersonTitleLabel.InnerText = LocRM.GetString("pnlPerson");
            this.lblCompany.Text = LocRM.GetString("Company");
            this.lblSalutation.Text = LocRM.GetString("SalutationID");
            this.lblSurName.Text = LocRM.GetString("SurName");
            this.lblFirstName.Text = LocRM.GetString("FirstName");
            this.lblJob.Text = LocRM.GetString("adrJob");
        }

        /// <summary>
        /// Validates and saves a new username for the current contact; each outcome writes a
        /// message to lblMsgInfo and returns, and every path except success also queues a script
        /// that focuses the new-username box.
        /// </summary>
        protected void imbSaveUsername_Click(object sender, ImageClickEventArgs e)
        {
            // Client script that moves focus back to txtNewUsername; it is registered under the
            // key SetFocus, so a page gets it at most once.
            string SetFocus = "<script  type=\"text/javascript\" language=\"javascript\" > document.getElementById(\"" + this.txtNewUsername.ClientID + "\").focus(); </script>";
            // The checks run on the trimmed value: an all-space entry counts as empty, and "  ab
            // " has length 2 and is rejected as shorter than 4.
            string userName = this.txtNewUsername.Value.Trim();

            if (userName != string.Empty)
            {
                if (userName.Length < 4)
                {
                    this.lblMsgInfo.Text = "" + CULabelling.getString("MinUsernameLengthLabel") + " 4";
                    this.Page.ClientScript.RegisterStartupScript(typeof(string), "SetFocus", SetFocus);
                    return;
                }

                // Updates only when no CU_CONTACT row already has this username, so resubmitting
                // the contact's own current name also counts as taken; the check and the update
                // run as one batch.
                string strSQL = "IF NOT EXISTS (SELECT username FROM [dbo].CU_CONTACT WHERE [username]=@username) Update CU_CONTACT Set [username]=@username WHERE [contact_id]=@contact_id";

                SqlParameter[] Parameter = new SqlParameter[2];
                Parameter[0] = new SqlParameter("@contact_id", Renmenex.ContentUpdate.Utility.UserID(Request).ToString());
                Parameter[1] = new SqlParameter("@username", this.txtNewUsername.Value);
                try
                {
                    int Rows = SqlHelper.ExecuteNonQuery(Renmenex.ContentUpdate.Utility.ConnString, CommandType.Text, strSQL, Parameter);
                    // ExecuteNonQuery returns the rows the UPDATE touched: above 0 means saved, 0
                    // means the UPDATE ran but matched no contact_id, and -1 means the IF skipped
                    // it because the name was taken.
                    if (Rows > 0)
                    {
                        this.lblMsgInfo.Text = CULabelling.getString("NewUsernameSavedLabel");
                        // The shown current name is updated in place and the input cleared, since
                        // GetCurrentValue does not run again on a postback.
                        this.spnCurrentUsername.InnerText = userName;
                        this.txtNewUsername.Value = string.Empty;
                        return;
                    }
                    else if (Rows == -1)  //Username already existed
                    {
                        this.lblMsgInfo.Text = CULabelling.getString("UsernameExistedLabel");
                        this.Page.ClientScript.RegisterStartupScript(typeof(string), "SetFocus", SetFocus);
                        return;
                    }
                    else
                    {
                        this.lblMsgInfo.Text = CULabelling.getString("CannotSaveNewUsernameLabel");
                        this.Page.ClientScript.RegisterStartupScript(typeof(string), "SetFocus", SetFocus);
                        return;
                    }
                }
                catch
                {
                    // Any database error gets the same could-not-save message as an update that
                    // matched no row.
                    this.lblMsgInfo.Text = CULabelling.getString("CannotSaveNewUsernameLabel");
                    this.Page.ClientScript.RegisterStartupScript(typeof(string), "SetFocus", SetFocus);
                    return;
                }
            }
            else
            {
                // An empty or all-space name is rejected before any database call.
                this.lblMsgInfo.Text = CULabelling.getString("NewUsernameRequiredLabel");
                this.Page.ClientScript.RegisterStartupScript(typeof(string), "SetFocus", SetFocus);
                return;
            }
        }

        /// <summary>
        /// Writes both dropdown selections to the contact's row; success is reported whenever the
        /// command does not throw, including when no row matched, and no focus script is queued on
        /// failure.
        /// </summary>
        protected void imbSaveLanguage_Click(object sender, ImageClickEventArgs e)
        {
            //Save
            string strSQL = " Update CU_CONTACT Set [UILanguage_id]=@UILanguage_id, [ContentLanguage_id]=@ContentLanguage_id WHERE [contact_id]=@contact_id";
            SqlParameter[] Parameter = new SqlParameter[3];
            Parameter[0] = new SqlParameter("@contact_id", Renmenex.ContentUpdate.Utility.UserID(Request).ToString());
            Parameter[1] = new SqlParameter("@UILanguage_id", this.ddGUILanguage.SelectedValue);
            Parameter[2] = new SqlParameter("@ContentLanguage_id", this.ddContentLanguage.SelectedValue);
            try
            {
                SqlHelper.ExecuteNonQuery(Renmenex.ContentUpdate.Utility.ConnString, CommandType.Text, strSQL, Parameter);
                this.lblMsgInfo.Text = CULabelling.getString("LanguageSavedLabel");
            }
            catch
            {
                this.lblMsgInfo.Text = CULabelling.getString("CannotSaveLanguageLabel");
            }
        }
        /// <summary>
        /// Validates the two password boxes and, when they pass, hands the trimmed new password to
        /// Save; the checks run in order: both filled, minimum length, then match.
        /// </summary>
        protected void imbSavePassword_Click(object sender, ImageClickEventArgs e)
        {

            string myContactID = Renmenex.ContentUpdate.Utility.UserID(Request).ToString();
            string newPassword = this.txbNewPassword.Value.Trim();
            string confirmPassword = this.txbConfirmNewPassword.Value.Trim();

            string SetFocus = "<script  type=\"text/javascript\" language=\"javascript\" > document.getElementById(\"" + this.txbNewPassword.ClientID + "\").focus(); </script>";

            // The minimum length comes from the CUProfilePasswordMinLength setting; a missing,
            // non-numeric or zero value leaves 0 and falls back to 6, so "8" gives 8 and "abc"
            // gives 6.
            int minPasswordLength = 0;
            int.TryParse(Renmenex.ContentUpdate.Utility.GetSettingValue("CUProfilePasswordMinLength"), out minPasswordLength);
            if (minPasswordLength == 0) minPasswordLength = 6;

            lblMsgInfo.Text = "";

            //Bearbeiten
            if (!string.IsNullOrEmpty(newPassword) && !string.IsNullOrEmpty(confirmPassword))
            {
                //Check Min Length
                if (newPassword.Length < minPasswordLength)
                {
                    // Example: with minimum 6, a trimmed "abc12" (5 characters) shows the
                    // minimum-length label followed by " 6".
                    this.lblMsgInfo.Text = CULabelling.getString("MinPasswordLengthLabel") + " " + minPasswordLength.ToString();
                    this.Page.ClientScript.RegisterStartupScript(typeof(string), "SetFocus", SetFocus);
                    return;
                }

                //Check confirm password
                if (txbConfirmNewPassword.Value.Equals(txbNewPassword.Value, StringComparison.InvariantCulture))
                {
                    // Save reports failure only through its return value; the message and, on
                    // failure, the focus script follow from it.
                    bool isSuccess = Save(myContactID, newPassword);

                    lblMsgInfo.Text = isSuccess ? CULabelling.getString("NewPasswordSavedLabel") : CULabelling.getString("CannotSaveNewPasswordLabel");
                    if (!isSuccess)
                    {
                        this.Page.ClientScript.RegisterStartupScript(typeof(string), "SetFocus", SetFocus);
                    }
                    return;
                }
                // Reached only when both boxes are filled, the new password is long enough, and
                // the two values differ.
                lblMsgInfo.Text = CULabelling.getString("PasswordsNotMatchLabel");
                this.Page.ClientScript.RegisterStartupScript(typeof(string), "SetFocus", SetFocus);
            }
            else
            {
                // When both boxes are empty, the new-password message is shown.
                if (string.IsNullOrEmpty(newPassword))
                    lblMsgInfo.Text = CULabelling.getString("NewPasswordRequiredLabel");
                else
                    lblMsgInfo.Text = CULabelling.getString("ConfirmPasswordRequiredLabel");

                this.Page.ClientScript.RegisterStartupScript(typeof(string), "SetFocus", SetFocus);
                return;
            }
        }

        /// <summary>
        /// Runs one parameterized UPDATE of the password column for the given contact id on its own
        /// connection; it returns false if opening or executing throws, and an update that matches
        /// no row still returns true.
        /// </summary>
        private bool Save(string contactID, string passWord)
        {
            bool ret = true;
            SqlConnection cn = null;
            try
            {
                //save adr record
                cn = new SqlConnection(Renmenex.ContentUpdate.Utility.ConnString);
                cn.Open();

                SqlCommand oCm = new SqlCommand();
                oCm.CommandText = string.Format(
                    "Update CU_CONTACT Set password=@password Where contact_id=@contact_id"
                    );

                oCm.CommandType = CommandType.Text;
                oCm.Connection = cn;



                SqlParameter oPm = new SqlParameter();
                oPm.ParameterName = "@password";
                oPm.Value = passWord;
                oCm.Parameters.Add(oPm);

                oPm = new SqlParameter();
                oPm.ParameterName = "@contact_id";
                oPm.Value = contactID;
                oCm.Parameters.Add(oPm);

                oCm.ExecuteNonQuery();
            }
            catch (Exception)
            {
                ret = false;
            }
            finally
            {
                // The finally block closes the connection on both paths; cn is still null when the
                // constructor throws, hence the null check.
                if (cn != null && cn.State == ConnectionState.Open)
                    cn.Close();
            }

            return ret;
        }

        /// <summary>
        /// Fills the detail spans from the Contact loaded by id; country, region and salutation are
        /// stored on the contact as ids and resolved through their own objects.
        /// </summary>
        private void LoadContact(string contactID)
        {
            Contact theContact = new Contact();
            theContact.Load(contactID);

            this.spnAddress1.InnerText = theContact.Address1;
            this.spnAddress2.InnerText = theContact.Address2;
            this.spnPostBox.InnerText = theContact.PostBox;

            Country theCountry = new Country();
            int ccode = 0;
            // Non-numeric or empty ids parse to 0, and the lookup object is then given id 0.
            int.TryParse(theContact.CountryCode, out ccode);
            ((LoadableObject)theCountry).ID = ccode;
            ((LoadableObject)theCountry).LanguageID = MaskLanguage;
            ((LoadableObject)theCountry).Load();
            // The country is loaded in the page's UI language, so the name shown follows
            // MaskLanguage.
            this.spnCountryCode.InnerText = theCountry.CountryName;
            this.spnPostalCode.InnerText = theContact.PostalCode;
            this.spnCity.InnerText = theContact.City;

            // The region lookup sets only an id before Load, with no language.
            Region theRegion = new Region();
            int rID = 0;
            int.TryParse(theContact.RegionID, out rID);
            theRegion.ID = rID;
            theRegion.Load();
            this.spnRegion.InnerText = theRegion.RegionName;
            this.spnAdrDistrict.InnerText = theContact.District;

            this.spnCompany.InnerText = theContact.Company;
            
            Salutation theSalutation = new Salutation();
            int sID = 0;
            int.TryParse(theContact.SalutationID, out sID);
            theSalutation.ID = sID;
            this.spnSalutation.InnerText = theSalutation.SalutationText;
            this.spnSurName.InnerText = theContact.SurName;
            this.spnFirstName.InnerText = theContact.FirstName;
            this.spnlJob.InnerText = theContact.Job;

            this.spnPhone.InnerText = theContact.Phone;
            this.spnEmail.InnerText = theContact.Email;
        }

        /// <summary>
        /// InitializeComponent runs before base.OnInit, so the password button's Click handler is
        /// attached before Init is raised; it is the only handler wired here.
        /// </summary>
        override protected void OnInit(EventArgs e)
        {
            InitializeComponent();
            base.OnInit(e);
        }

        private void InitializeComponent()
        {
            this.imbSavePassword.Click += new ImageClickEventHandler(this.imbSavePassword_Click);
        }
    }
}
