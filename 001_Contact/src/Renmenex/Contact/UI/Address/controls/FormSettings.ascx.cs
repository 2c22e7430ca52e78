/*
 * Lets an administrator view and change the stored settings of one form, chosen by the "form"
 * query value: its status, password rules, opt-in and opt-out choices, hash and IP flags, limits
 * on e-mail sending and failed logins, and the blocking message. On first load the form id is kept
 * in a text box so that later postbacks can reuse it, the captions are filled, and readSettings
 * copies the database row into the controls. Save builds one UPDATE from the controls, runs it,
 * and then rereads the row so the page shows what was stored. Clear only rereads it.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using Microsoft.ApplicationBlocks.Data;

using Renmenex.ContentUpdate;
using Renmenex.Labelling;

namespace Renmenex.Contact.UI.Address.controls
{
    public class FormSettings : System.Web.UI.UserControl
    {
        protected Labelling LocRM;
        /// <summary>
        /// Supplies every caption and button text shown by this control and is built on each
        /// request from the UI language id.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
         
        /// <summary>
        /// Result of the last readSettings call; only the first row of its first table is ever
        /// read.
        /// </summary>
        protected DataSet DSSettings;
        protected Formfield Formfield;
        /// <summary>
        /// UI language id as text. It stays "0" when Identity.UILanguageId throws, and it is parsed
        /// back to an int for CULabelling.
        /// </summary>
        protected string MaskLanguage;

        /// <summary>
        /// Keeps the form id across postbacks, because the query string is read only on the first
        /// load; both buttons parse it with Convert.ToInt32.
        /// </summary>
        protected TextBox txbFormID;
        /// <summary>
        /// Holds the raw status value from the row so that saveSettings can write it back
        /// unchanged; lblStatusValue shows only the active or inactive text.
        /// </summary>
        protected TextBox txbStatus;
        protected HtmlGenericControl lblFormulareTitle;
        protected HtmlGenericControl lblFormName;
        protected HtmlGenericControl lblFormNameTitle;
        protected HtmlGenericControl lblFormDescription;
        protected HtmlGenericControl lblFormDescriptonText;
        protected HtmlGenericControl lblStatus;
        protected HtmlGenericControl lblStatusValue;
        protected HtmlGenericControl lblPassword;
        protected CheckBox ckbPassword;
        protected HtmlGenericControl lblPasswordCreation;
        protected CheckBox ckbPasswordCreate;
        protected HtmlGenericControl lblPasswordGenerate;
        protected CheckBox ckbPasswordGenerate;
        protected HtmlGenericControl lblPasswordLength;
        protected DropDownList ddlPasswordLength;
        protected HtmlGenericControl lblOptIn;
        protected DropDownList ddlOptIn;
        protected HtmlGenericControl lblOptOut;
        protected DropDownList ddlOptOut;
        protected HtmlGenericControl lblActivateHash;
        protected CheckBox chkActivateHash;
        protected HtmlGenericControl lblIPRestriction;
        protected CheckBox chkIPRestriction;
        protected HtmlGenericControl lblLimitNumberEmailSend;
        protected TextBox txtLimitNumberEmailSend;
        protected HtmlGenericControl lblMaxNumberUnsuccessfullyLogin;
        protected TextBox txtMaxNumberUnsuccessfullyLogin;
        protected HtmlGenericControl lblBlockingMessage;
        protected TextBox txtBlockingMessage;
        protected HtmlGenericControl lblDifferentPasswordInForm;
        protected CheckBox chkDifferentPasswordInForm;
        protected Button butSave;
        protected Button butClear;

        protected void Page_Load(object sender, System.EventArgs e)
        {
            MaskLanguage = "0";
            try
            {
                MaskLanguage = Identity.UILanguageId.ToString();
            }
            catch 
            {
            }

            Formfield = new Formfield();
            LocRM = new Labelling(MaskLanguage);
            CULabelling = new Renmenex.Labelling.Labelling(int.Parse(MaskLanguage));
            // Settings are read only on the first load, so on a postback the user's edits in the
            // controls survive until Save or Clear handles them.
            if (!Page.IsPostBack )
            {
                // A missing "form" parameter gives null here, which Convert.ToInt32 turns into 0;
                // a non-numeric value throws FormatException.
                txbFormID.Text = Request.QueryString["form"];
                Labelling();
                readSettings(Convert.ToInt32(txbFormID.Text));
            }
        }

        /// <summary>
        /// Sets only the static captions. The form name, the description and the status value are
        /// filled from the data row by readSettings.
        /// </summary>
        private void Labelling()
        {
            lblFormName.InnerText = CULabelling.getString("FormNameLabel");
            lblStatus.InnerText = CULabelling.getString("StatusLabel");
            lblPassword.InnerText = CULabelling.getString("FromularePasswordLabel");
            lblPasswordCreation.InnerText = CULabelling.getString("FormulareCreatePasswordLabel");
            lblPasswordGenerate.InnerText = CULabelling.getString("FormulareGeneratePasswordLabel");
            lblPasswordLength.InnerText = CULabelling.getString("FormulareLengthPasswordLabel");
            lblOptIn.InnerText = CULabelling.getString("OptInLabel");
            lblOptOut.InnerText = CULabelling.getString("OptOutLabel");
            lblFormulareTitle.InnerText = CULabelling.getString("FormulareTitleLabel");
            lblFormDescription.InnerText = CULabelling.getString("FormDescriptionLabel");
            lblActivateHash.InnerText = CULabelling.getString("ActivateHashValue");
            lblIPRestriction.InnerText = CULabelling.getString("FormularIPRestrictionLabel");
            lblLimitNumberEmailSend.InnerText = CULabelling.getString("LimitNumberEmailSend");
            lblMaxNumberUnsuccessfullyLogin.InnerText = CULabelling.getString("MaxNumberUnsuccessfullyLogin");
            lblBlockingMessage.InnerText = CULabelling.getString("BlockingMessage");
            lblDifferentPasswordInForm.InnerText = CULabelling.getString("DifferentPasswordInForm");
            butSave.Text = CULabelling.getString("SaveButton");
            butClear.Text = CULabelling.getString("ClearButton");
        }

        /// <summary>
        /// Driven by the row's enabled flag. Only the password and opt-in/opt-out inputs are
        /// toggled, and Save and Clear are hidden rather than disabled, so a disabled form shows no
        /// buttons. The hash, IP, limit, message and different-password inputs are not touched
        /// here.
        /// </summary>
        private void setEnabled(bool enable)
        {
            ckbPassword.Enabled = enable;
            ckbPasswordGenerate.Enabled = enable;
            ddlPasswordLength.Enabled = enable;
            ddlOptIn.Enabled = enable;
            ddlOptOut.Enabled = enable;
            ckbPasswordCreate.Enabled = enable;

            butSave.Visible = enable;
            butClear.Visible = enable;
        }

        private void saveSettings(int formular)
        {
            // Convert.ToInt16 on a bool gives 1 or 0, so these strings hold "1" or "0".
            string generate = Convert.ToInt16(ckbPasswordGenerate.Checked).ToString();
            string create = Convert.ToInt16(ckbPasswordCreate.Checked).ToString();
            int limitEmail = 0;
            int maxLogin = 0;
            string blockmessage = "";

            // TryParse sets the out value to 0 when the text is empty or not a number, so a blank
            // box stores 0; readSettings later leaves such a box unfilled.
            Int32.TryParse(txtLimitNumberEmailSend.Text, out limitEmail);
            Int32.TryParse(txtMaxNumberUnsuccessfullyLogin.Text, out maxLogin);
           
            blockmessage = txtBlockingMessage.Text;
            

            // The password flags cascade: no password clears both create and generate, and no
            // create clears generate. Example: password on, create off and generate on stores
            // passwordCreate 0 and passwordGenerate 0, and the reread after saving unticks
            // generate on screen.
            if(!ckbPassword.Checked)
            {
                generate = "0";
                create = "0";
            }
            if(!ckbPasswordCreate.Checked)
            {
                generate = "0";
            }

            // formName and formText come from the labels that readSettings filled, not from input
            // controls. Text values have their single quotes doubled, so O'Neil is sent as
            // 'O''Neil'. status goes through Convert.ToInt16, so a non-numeric txbStatus throws
            // before anything is written.
            string sql = "UPDATE NL_FORM " +
                                   " SET formName = '" + lblFormNameTitle.InnerText.Replace("'", "''") + "', " + 
                                   " formText = '" + lblFormDescriptonText.InnerText.Replace("'", "''") + "', " +
                                   " status = " + Convert.ToInt16(txbStatus.Text) + ", " +
                                   " password = " + Convert.ToInt16(ckbPassword.Checked) + ", " +
                                   " passwordCreate = " + Convert.ToInt16(create) + ", " +
                                   " passwordGenerate = " + Convert.ToInt16(generate) + ", " +
                                   " passwordLength = " + Convert.ToInt16(ddlPasswordLength.SelectedItem.Value) + ", " +
                                   " optIn = " + Convert.ToInt16(ddlOptIn.SelectedItem.Value) + ", " +
                                   " optOut = " + Convert.ToInt16(ddlOptOut.SelectedItem.Value) + ", " +
                                   " ActiveHashValue = " + Convert.ToInt16(chkActivateHash.Checked) + ", " +
                                   " IPRestriction = " + Convert.ToInt16(chkIPRestriction.Checked) + ", " +
                                   " LimitNumberEmailSend = " + limitEmail + ", " +
                                   " MaxNumberUnsuccessfullyLogin = " + maxLogin + ", " +
                                   " BlockingUnsuccessfullyLoginMessage = '" + blockmessage.Replace("'", "''").Trim() + "', " +
                                   " DifferentPasswordInForm = " + Convert.ToInt16(chkDifferentPasswordInForm.Checked) +
                                   " WHERE (form_id = " + formular + ")";
        
            // Rereading right after the update replaces the control values with what the database
            // now holds, including the cascaded password flags.
            DB.Execute(sql);
            readSettings(formular);

            // Uses the checkbox as reset by the reread, so hash generation runs only when the
            // stored ActiveHashValue is true.
            if(chkActivateHash.Checked)
                ContactHashUtility.GenerateForm(formular);
        }

        /// <summary>
        /// Copies the first row of the settings set into the controls. An empty result throws on
        /// Rows[0] before any control changes.
        /// </summary>
        private void readSettings(int formular)
        {
            DSSettings = Formfield.readSettings(formular);
            lblFormNameTitle.InnerText = DSSettings.Tables[0].Rows[0]["formName"].ToString();
            lblFormDescriptonText.InnerText = DSSettings.Tables[0].Rows[0]["formText"].ToString();

            txbStatus.Text = DSSettings.Tables[0].Rows[0]["status"].ToString();
            // Only the exact text "1" shows active; 0, any other number or an empty value shows
            // inactive.
            if (DSSettings.Tables[0].Rows[0]["status"].ToString() == "1")
            {
                lblStatusValue.InnerText = "active";
            }
            else
            {
                lblStatusValue.InnerText = "inactive";
            }
            
            // These three flags have no DBNull check, so a NULL column makes Convert.ToBoolean
            // throw InvalidCastException.
            ckbPassword.Checked = Convert.ToBoolean(DSSettings.Tables[0].Rows[0]["password"]);
            ckbPasswordCreate.Checked = Convert.ToBoolean(DSSettings.Tables[0].Rows[0]["passwordCreate"]);
            ckbPasswordGenerate.Checked = Convert.ToBoolean(DSSettings.Tables[0].Rows[0]["passwordGenerate"]);

            // The selection must be cleared first, because a DropDownList throws when two items
            // are marked selected. FindByValue returns null when the stored value is not an item,
            // and the .Selected access then throws NullReferenceException.
            ddlPasswordLength.SelectedIndex = -1;
            ddlPasswordLength.Items.FindByValue(DSSettings.Tables[0].Rows[0]["passwordLength"].ToString()).Selected = true;
            
            ddlOptIn.SelectedIndex = -1;
            ddlOptIn.Items.FindByValue(DSSettings.Tables[0].Rows[0]["optIn"].ToString()).Selected = true;
            
            ddlOptOut.SelectedIndex = -1;
            ddlOptOut.Items.FindByValue(DSSettings.Tables[0].Rows[0]["optOut"].ToString()).Selected = true;

            // When the hash or IP value is NULL, the checkbox is left as it is, so after Clear it
            // keeps whatever the user had posted.
            object objHash = DSSettings.Tables[0].Rows[0]["ActiveHashValue"];

            if (!Convert.IsDBNull(objHash))
                chkActivateHash.Checked = Convert.ToBoolean(objHash);

            object objIP = DSSettings.Tables[0].Rows[0]["IPRestriction"];

            if (!Convert.IsDBNull(objIP))
                chkIPRestriction.Checked = Convert.ToBoolean(objIP);

            // The enabled column has no NULL guard, and through setEnabled it decides whether the
            // settings can be edited.
            setEnabled(Convert.ToBoolean(DSSettings.Tables[0].Rows[0]["enabled"]));

            // Failures in these later columns, such as a missing column, are logged through DevLog
            // and leave the remaining controls unchanged instead of stopping the page.
            try
            {
                int limit = 0;
                // A database NULL comes back as DBNull, whose ToString is empty, so TryParse
                // yields 0. Values of 0 or less leave the text box with its current text. Example:
                // 25 shows "25", while NULL or 0 changes nothing.
                if (DSSettings.Tables[0].Rows[0]["LimitNumberEmailSend"] != null)
                {
                    Int32.TryParse(DSSettings.Tables[0].Rows[0]["LimitNumberEmailSend"].ToString(), out limit);
                   
                    if(limit >0)
                        txtLimitNumberEmailSend.Text = limit.ToString();
                }

                if (DSSettings.Tables[0].Rows[0]["MaxNumberUnsuccessfullyLogin"] != null)
                {
                    int maxLogin = 0;
                    Int32.TryParse(DSSettings.Tables[0].Rows[0]["MaxNumberUnsuccessfullyLogin"].ToString(), out maxLogin);

                    if (maxLogin > 0)
                        txtMaxNumberUnsuccessfullyLogin.Text = maxLogin.ToString();
                }
                
                if (DSSettings.Tables[0].Rows[0]["BlockingUnsuccessfullyLoginMessage"] != null)
                {
                    string mess = DSSettings.Tables[0].Rows[0]["BlockingUnsuccessfullyLoginMessage"].ToString();
                    // A NULL message becomes an empty string and clears the box; otherwise
                    // surrounding spaces are trimmed, which matches the Trim applied on save.
                    txtBlockingMessage.Text = String.IsNullOrEmpty(mess) ? "" : mess.Trim();
                }

                if (DSSettings.Tables[0].Rows[0]["DifferentPasswordInForm"] != null)
                {
                    object objDiP = DSSettings.Tables[0].Rows[0]["DifferentPasswordInForm"];
                    // A NULL here makes Convert.ToBoolean throw InvalidCastException, which the
                    // catch below logs, and the checkbox stays unchanged.
                    chkDifferentPasswordInForm.Checked = Convert.ToBoolean(objDiP);
                }
            }
            catch(Exception ex)
            {
                DevLog.Write("FormSetting-readSettings", ex.Message);
            }
        }

        /// <summary>
        /// Discards unsaved edits by rereading the stored row.
        /// </summary>
        protected void butClear_Click(object sender, System.EventArgs e)
        {
            readSettings(Convert.ToInt32(txbFormID.Text));
        }

        protected void butSave_Click(object sender, System.EventArgs e)
        {
            saveSettings(Convert.ToInt32(txbFormID.Text));
        }

        #region Web Form Designer generated code
        override protected void OnInit(EventArgs e)
        {
            //
            // CODEGEN: This call is required by the ASP.NET Web Form Designer.
            //
            InitializeComponent();
            base.OnInit(e);
        }
		
        /// <summary>
        ///		Required method for Designer support - do not modify
        ///		the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
        }
        #endregion
    }
}
