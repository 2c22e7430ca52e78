/*
 * Manages a contact's secure-area login records on an ASP.NET Web Forms page: it lists them in a
 * grid, edits one at a time in a form, and marks them deleted after a confirmation panel.
 * Page_Load reads the UI language and the ContactID query value on every request, but fills the
 * lookups and the grid only on the first request and relies on view state after that. The hidden
 * field hfSecureId holds the id of the record in the form, and "-1" means a new entry;
 * RefreshControl, SaveData and btnDelete_Click all use that convention. Deletion is two-step: the
 * id is parked in hfDeleteId, the Question panel is shown, and butYesDelete_Click does the
 * database change. Each query method builds a new SqlConnection and runs its SQL through
 * SqlHelper.
 */
namespace Renmenex.Contact.UI.Address
{
    using Renmenex.ContentUpdate;
    using Renmenex.Labelling;
    using Renmenex.Utility;
    using Microsoft.ApplicationBlocks.Data;
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;

    public class SecureAreaLogin : System.Web.UI.Page
    {
        /// <summary>
        /// UI language id kept as a string and converted to int at each use; it stays "0" when the
        /// identity lookup in Page_Load throws.
        /// </summary>
        protected string MaskLanguage;
        protected Labelling CULabelling;
        /// <summary>
        /// Contact whose logins are shown; 0 when the query string value is missing, empty or not
        /// an integer.
        /// </summary>
        protected int ContactID;
        protected HtmlHead Head1;
        protected HtmlForm FormSecureAreaLogin;
        protected HtmlGenericControl TitleLabel;
        protected Renmenex.Contact.UI.Address.controls.TabBar TabBar1;
        protected global::Activity_infocontrols_AddressInfo AddrInfo;
        protected Button btnAddNew;
        protected GridView grdSecureLogin;
        protected CompareValidator CompareValidator1;
        protected HtmlGenericControl SecureEditTitle;
        protected HiddenField hfSecureId;
        protected HiddenField hfPasswordDefault;
        protected Label lblForm;
        protected DropDownList ddlForm;
        protected Label lblUserName;
        protected TextBox txtUserName;
        protected Label lblPassword;
        protected TextBox txtPassword;
        protected Label lblConfirmPassword;
        protected TextBox txtConfirmPassword;
        protected Label lblAlternativPassword;
        protected TextBox txtAlternativPassword;
        protected Label lblStatus;
        protected DropDownList ddlStatus;
        protected Label lblLoginDisable;
        protected CheckBox chkDisable;
        protected Button btnSave;
        protected Button btnCancel;
        protected Button btnDelete;
        protected Panel Question;
        protected HiddenField hfDeleteId;
        protected HtmlGenericControl DeleteTitleLabel;
        protected ImageButton DeleteCloseImageButton;
        protected HtmlGenericControl lblDeleteQuestion;
        protected Button butYesDelete;
        protected Button butNoDelete;
        #region Event
        /// <summary>
        /// Handles the <see cref="E:Load" /> event.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        protected void Page_Load(object sender, EventArgs e)
        {
            // disable autocompletion for username
            txtUserName.Attributes.Add("autocomplete","off");

            // The default is set before the try, so a failure reading Identity or building
            // Labelling leaves language "0" instead of stopping the page.
            MaskLanguage = "0";
            try
            {
                MaskLanguage = Identity.UILanguageId.ToString();
                CULabelling = new Labelling(System.Convert.ToInt32(MaskLanguage));
            }
            catch
            {
            }
            this.Labelling();

            ContactID = 0;
            if (Request.QueryString["ContactID"] != null && Request.QueryString["ContactID"] != "")
            {
                // TryParse writes 0 into ContactID on failure, so "abc" yields contact 0 rather
                // than an exception.
                int.TryParse(Request.QueryString["ContactID"], out ContactID);
            }

            // On postbacks the dropdowns and grid keep their items from view state, and rebinding
            // here would reset the user's choices before the click handlers run.
            if (!this.IsPostBack)
            {
                LoadLookup(Convert.ToInt32(MaskLanguage));
                BindGrid(ContactID, Convert.ToInt32(MaskLanguage));
            }

            // Hidden on every load; the row command and delete button handlers run after Page_Load
            // and set it visible again only when a deletion needs confirming.
            Question.Visible = false;

            Address.AddressTabBar(TabBar1, CULabelling, ContactID.ToString());
            TabBar1.SetSelectedTabBasedOnCaption(CULabelling.getString("SecureAraLoginPage"));
            TabBar1.SelectedTab = 2;
        }

        private void Labelling()
        {
            //lang
            this.btnAddNew.Text = CULabelling.getString("NewEntryButton");
            this.lblForm.Text = CULabelling.getString("SecureFormFieldLabel");
            this.TitleLabel.InnerText = CULabelling.getString("SecureAraLoginPage");
            this.SecureEditTitle.InnerText = CULabelling.getString("SecureAraLoginPage");
            this.lblUserName.Text = CULabelling.getString("SecureUserNameFieldLabel");
            this.lblPassword.Text = CULabelling.getString("SecurePasswordFieldLabel");
            this.lblConfirmPassword.Text = CULabelling.getString("SecureConfirmPasswordFieldLabel");
            this.lblAlternativPassword.Text = CULabelling.getString("SecureAltPasswordFieldLabel");
            this.lblStatus.Text = CULabelling.getString("SecureStatusFieldLabel");
            this.lblLoginDisable.Text = CULabelling.getString("SecureLoginDisableFieldLabel");
            this.btnSave.Text = CULabelling.getString("SaveButton");
            this.btnCancel.Text = CULabelling.getString("CancelButton");
            this.btnDelete.Text = CULabelling.getString("DeleteButton");
            this.CompareValidator1.ErrorMessage = CULabelling.getString("SecureComparePassFieldLabel");
            this.lblDeleteQuestion.InnerText = CULabelling.getString("SecureDelQuestionFieldLabel");
        }

        /// <summary>
        /// Replaces the grid contents with the current list for the contact; a null table from a
        /// failed query is bound as the data source as it is.
        /// </summary>
        private void BindGrid(int contactId, int langId)
        {
            DataTable s = GetListSecureArea(contactId, langId);

            grdSecureLogin.DataSource = s;
            grdSecureLogin.DataBind();
        }

        /// <summary>
        /// Header cells get localized captions, except the ID column, which is fixed. Data rows
        /// turn the LoginDisable flag into the localized yes or no text.
        /// </summary>
        protected void grdSecureLogin_ItemDataBound(object sender, GridViewRowEventArgs e)
        {
            DataRowView oDRV = null;

            if (e.Row.RowType == DataControlRowType.Header)
            {
                LinkButton lnkID = (LinkButton)e.Row.FindControl("lnkID");
                lnkID.Text = "ID";

                lnkID = (LinkButton)e.Row.FindControl("lnkForm");
                lnkID.Text = CULabelling.getString("SecureFormFieldLabel");

                lnkID = (LinkButton)e.Row.FindControl("lnkUserName");
                lnkID.Text = CULabelling.getString("SecureUserNameFieldLabel");

                lnkID = (LinkButton)e.Row.FindControl("lnkStatus");
                lnkID.Text = CULabelling.getString("SecureStatusFieldLabel");

                lnkID = (LinkButton)e.Row.FindControl("lnkDisable");
                lnkID.Text = CULabelling.getString("SecureLoginDisableFieldLabel");
            }

            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                oDRV = (DataRowView)e.Row.DataItem;
                Label lblDisable = (Label)e.Row.FindControl("lblDisable");

                if (oDRV["LoginDisable"] != null)
                {
                    lblDisable.Text = Convert.ToBoolean(oDRV["LoginDisable"]) ? CULabelling.getString("SecureYesFieldLabel") : CULabelling.getString("SecureNoFieldLabel");
                }
            }
        }
        /// <summary>
        /// CommandArgument carries the login record id for both commands. EditRow loads that record
        /// into the edit form; DeleteRow only asks for confirmation.
        /// </summary>
        protected void grdSecureLogin_RowCommand(object sender, GridViewCommandEventArgs e)
        {
            if (e.CommandName.Equals("EditRow"))
            {
                int id = Convert.ToInt32(e.CommandArgument);
                DataTable dt = Get1ContactLogin(id);
                // An id with no matching row leaves the form as it was.
                if (dt.Rows.Count > 0)
                {
                    AssignDataToControl(dt.Rows[0]);
                }
            }
            else if (e.CommandName.Equals("DeleteRow"))
            {
                int id = Convert.ToInt32(e.CommandArgument);
                // The id is stored in a hidden field so that it survives until butYesDelete_Click
                // on the next postback.
                hfDeleteId.Value = id.ToString();
                Question.Visible = true;
            }
        }

        private void LoadLookup(int langId)
        {
            //load form
            ddlForm.DataSource = GetListForm(langId);
            ddlForm.DataValueField = "form_data_formdefinition_id";
            ddlForm.DataTextField = "FormName";
            ddlForm.DataBind();
            // Index -1 clears any selection after binding.
            ddlForm.SelectedIndex = -1;
            //load active
            ddlStatus.DataSource = GetListActive();
            ddlStatus.DataValueField = "CONT_Code_ActiveState_id";
            ddlStatus.DataTextField = "ActiveState";
            ddlStatus.DataBind();
            ddlStatus.SelectedIndex = -1;
        }
        /// <summary>
        /// Puts the form into new-entry mode. hfSecureId "-1" makes SaveData insert, and it makes
        /// btnDelete_Click do nothing.
        /// </summary>
        private void RefreshControl()
        {
            hfSecureId.Value = "-1";
            txtUserName.Text = string.Empty;
            txtPassword.Text = string.Empty;
            txtConfirmPassword.Text = string.Empty;
            txtAlternativPassword.Text = string.Empty;
            // The value attributes of the password boxes are cleared as well as their Text.
            txtPassword.Attributes.Add("value", string.Empty);
            txtConfirmPassword.Attributes.Add("value", string.Empty);
            ddlForm.SelectedIndex = 0;
            ddlStatus.SelectedIndex = 0;
            chkDisable.Checked = false;
            // Clearing the stored password copy means a later save has nothing to compare the new
            // password against.
            hfPasswordDefault.Value = string.Empty;
        }

        /// <summary>
        /// The stored password value goes into the hidden field, not into txtPassword, so the
        /// password box stays as it was. SaveData compares a newly encrypted password with that
        /// hidden value.
        /// </summary>
        private void AssignDataToControl(DataRow dr)
        {
            if (dr != null)
            {
                hfSecureId.Value                = dr["CONT_Data_ContactLogin_id"].ToString();
                txtUserName.Text                = dr["Username"].ToString();
                hfPasswordDefault.Value = dr["Password"].ToString();
                txtAlternativPassword.Text = dr["Password_Alternative"].ToString();
                chkDisable.Checked              = Convert.ToBoolean(dr["LoginDisable"]) ? true : false;
                // FindByValue returns null for an id that is not in the list, IndexOf then gives
                // -1, and the dropdown is left with no selection.
                ddlForm.SelectedIndex           = ddlForm.Items.IndexOf(ddlForm.Items.FindByValue(dr["fk_FORM_Base_FormDefinition_id"].ToString()));
                ddlStatus.SelectedIndex         = ddlStatus.Items.IndexOf(ddlStatus.Items.FindByValue(dr["fk_CONT_Code_ContactLoginActivationStatus_id"].ToString()));
            }
        }

        #endregion Event

        #region Query
        /// <summary>
        /// Gets the list secure area.
        /// </summary>
        /// <param name="contactId">The contact id.</param>
        /// <param name="langId">The lang id.</param>
        /// <returns>DataTable.</returns>
        private DataTable GetListSecureArea(int contactId, int langId)
        {
            SqlConnection conn = null;
            SqlDataReader dr = null;
            SqlParameter[] paramArr = new SqlParameter[2];
            paramArr[0] = new SqlParameter("@ContactId", contactId);
            paramArr[1] = new SqlParameter("@fk_language_id", langId);
            try
            {
                conn = new SqlConnection(Utility.ConnString);
                SqlCommand comm = new SqlCommand();
                dr = SqlHelper.ExecuteReader(conn, CommandType.Text, "exec udsp_CU_GetListSecureAreaLogin @ContactId, @fk_language_id", paramArr);
                DataTable dt = new DataTable();
                // Load copies every row into memory, so the reader and connection can be closed
                // before the grid binds.
                dt.Load(dr);
                dr.Close();
                return dt;
            }
            catch (Exception ex)
            {
                if (dr != null) dr.Close();
                // Any exception is swallowed and null is returned, so callers cannot tell an error
                // from a result.
                return null;
            }
            finally
            {
                if (conn != null) conn.Close();
            }
        }
        private DataTable Get1ContactLogin(int id)
        {
            SqlConnection conn = null;
            SqlDataReader dr = null;
            SqlParameter[] paramArr = new SqlParameter[1];
            paramArr[0] = new SqlParameter("@ContactLoginId", id);
            try
            {
                conn = new SqlConnection(Utility.ConnString);
                SqlCommand comm = new SqlCommand();
                dr = SqlHelper.ExecuteReader(conn, CommandType.Text, "exec udsp_CU_Get1ContactLogin @ContactLoginId", paramArr);
                DataTable dt = new DataTable();
                dt.Load(dr);
                return dt;
            }
            catch (Exception ex)
            {
                // On error null is returned; the reader and connection are closed in finally on
                // both paths.
                return null;
            }
            finally
            {
                if (dr != null) dr.Close();
                if (conn != null) conn.Close();
            }
        }
        private DataTable GetListForm(int langId)
        {
            //Falls das Secure-Formular in der  aktuelle_Sprache (@langId) kein "FormName" hat,  dann wird der Form-Name in Default-Sprache angezeigt.

            string strSql = "DECLARE @fk_language_id AS INT  ";
            // langId is an int, so the formatted text can only be a number.
            strSql += string.Format("Set @fk_language_id = {0} ", langId);
            strSql += "DECLARE @DefaultLang AS INT\t";
            strSql += "SET @DefaultLang = dbo.udfnc_DefaultLanguage() ";
            strSql += "SELECT fd.form_data_formdefinition_id , fdl.FormName\t";
            strSql += "FROM FORM_Data_FormDefinition fd\t";
            strSql += "LEFT OUTER JOIN FORM_Data_FormDefinition_Lang fdl\t";
            // The subquery picks one language row per form, preferring the requested language over
            // the default. Example: requested 3, default 1, so 3 is not less than 1 and the rows
            // sort by -id (-3 before -1), which puts language 3 first. With requested 1 and
            // default 3 they sort by id, and 1 again comes first. The LEFT JOIN keeps forms that
            // have neither language, with a null FormName.
            strSql += "ON fdl.FORM_Data_FormDefinition_Lang_ID = (SELECT TOP 1 l2.FORM_Data_FormDefinition_Lang_ID  FROM FORM_Data_FormDefinition_Lang l2 WHERE l2.fk_form_data_formdefinition_id = fd.form_data_formdefinition_id AND (l2.fk_language_id = @fk_language_id OR l2.fk_language_id = @DefaultLang) ORDER BY CASE WHEN @fk_language_id < @DefaultLang THEN l2.fk_language_id ELSE -l2.fk_language_id END ASC )";

            SqlConnection conn = null;
            SqlDataReader dr = null;
            try
            {
                conn = new SqlConnection(Utility.ConnString);
                SqlCommand comm = new SqlCommand();
                dr = SqlHelper.ExecuteReader(conn, CommandType.Text, strSql);
                DataTable dt = new DataTable();
                dt.Load(dr);
                dr.Close();
                return dt;
            }
            catch (Exception ex)
            {
                if (dr != null) dr.Close();
                return null;
            }
            finally
            {
                if (conn != null) conn.Close();
            }
        }
        private DataTable GetListActive()
        {
            // Only states with Hide = 0 are offered in the status dropdown.
            string strSql = "SELECT c.CONT_Code_ActiveState_id, c.ActiveState FROM CONT_Code_ActiveState c WHERE c.Hide = 0 ";

            SqlConnection conn = null;
            SqlDataReader dr = null;
            try
            {
                conn = new SqlConnection(Utility.ConnString);
                SqlCommand comm = new SqlCommand();
                dr = SqlHelper.ExecuteReader(conn, CommandType.Text, strSql);
                DataTable dt = new DataTable();
                dt.Load(dr);
                return dt;
            }
            catch (Exception ex)
            {
                return null;
            }
            finally
            {
                if (dr != null) dr.Close();
                if (conn != null) conn.Close();
            }
        }
        /// <summary>
        /// Builds all nine parameters once. The insert procedure gets seven of them, leaving out
        /// the record id and the password-update flag. The update procedure gets all nine.
        /// </summary>
        private void SaveData()
        {
            SqlConnection conn;
            SqlParameter[] paramArr = new SqlParameter[9];
            paramArr[0] = new SqlParameter("@CONT_Data_ContactLogin_id", hfSecureId.Value);
            paramArr[1] = new SqlParameter("@fk_CONT_Data_ContactData_id", ContactID);
            paramArr[2] = new SqlParameter("@fk_CONT_Base_FormDefinition_id", ddlForm.SelectedValue);
            paramArr[3] = new SqlParameter("@Username", string.IsNullOrEmpty(txtUserName.Text) ? string.Empty : txtUserName.Text.Trim());

            string password = string.Empty;
            string sharedkey = GetSettingKey("SecurePagesLogin_SharedKey");
            // The password is encrypted only when both the entered text and the shared key setting
            // are non-empty; otherwise an empty string is sent.
            if (!string.IsNullOrEmpty(txtPassword.Text) && !string.IsNullOrEmpty(sharedkey))
            {
                password = CUSecurity.__Encrypt(txtPassword.Text, sharedkey);
            }

            paramArr[4] = new SqlParameter("@Password", password);
            paramArr[5] = new SqlParameter("@Password_Alternative", string.IsNullOrEmpty(txtAlternativPassword.Text) ? string.Empty : txtAlternativPassword.Text.Trim());
            paramArr[6] = new SqlParameter("@fk_CONT_Code_ActiveState_id", ddlStatus.SelectedValue);
            paramArr[7] = new SqlParameter("@LoginDisable", chkDisable.Checked);
            bool isUpdatePassword = false;
            // The flag is set only when editing an existing record and the newly encrypted
            // password differs from the stored one. Example: editing record 12 with the password
            // box blank gives password "", so the flag stays false. Inserts never set it.
            if (!string.IsNullOrEmpty(password) && !password.Equals(hfPasswordDefault.Value) && !hfSecureId.Value.Equals("-1"))
            {
                isUpdatePassword = true;
            }
            paramArr[8] = new SqlParameter("@IsUpdatePass", isUpdatePassword);

            try
            {
                conn = new SqlConnection(Utility.ConnString);
                SqlCommand comm = new SqlCommand();
                // "-1" in hfSecureId selects insert, and any other value selects update of that
                // id.
                if (hfSecureId.Value.Equals("-1"))
                    SqlHelper.ExecuteNonQuery(conn, CommandType.StoredProcedure, "udsp_CU_Insert_CONT_Data_ContactLogin", new SqlParameter[] { paramArr[1], paramArr[2], paramArr[3], paramArr[4], paramArr[5], paramArr[6], paramArr[7] });
                else
                    SqlHelper.ExecuteNonQuery(conn, CommandType.StoredProcedure, "udsp_CU_Update_CONT_Data_ContactLogin", new SqlParameter[] { paramArr[0], paramArr[1], paramArr[2], paramArr[3], paramArr[4], paramArr[5], paramArr[6], paramArr[7], paramArr[8] });
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Returns the first Setting_Value for the key. It returns an empty string when no row
        /// matches or the query fails, so callers check with IsNullOrEmpty.
        /// </summary>
        private string GetSettingKey(string key)
        {
            string strSql = "SELECT top 1 Setting_Value FROM CONT_Code_GeneralSettings where Setting_Key = @SettingKey ";

            SqlConnection conn;
            SqlDataReader dr = null;
            try
            {
                conn = new SqlConnection(Utility.ConnString);
                SqlCommand comm = new SqlCommand();
                // A null key is sent as an empty string, which also lets a missing key return an
                // empty result.
                dr = SqlHelper.ExecuteReader(conn, CommandType.Text, strSql, new SqlParameter("@SettingKey", key ?? string.Empty));
                DataTable dt = new DataTable();
                dt.Load(dr);
                dr.Close();
                if (dt.Rows.Count > 0)
                {
                    return dt.Rows[0]["Setting_Value"].ToString();
                }
            }
            catch (Exception ex)
            {
                if (dr != null) dr.Close();
                return string.Empty;
            }
            return string.Empty;
        }

        private void Delete(int id)
        {
            SqlConnection conn;
            // The row is kept and its active state is set to 99, so the record stays in the table.
            string strSql = string.Format("UPDATE CONT_Data_ContactLogin SET fk_CONT_Code_ActiveState_id = 99 WHERE CONT_Data_ContactLogin_id = {0}", id);
            try
            {
                conn = new SqlConnection(Utility.ConnString);
                SqlCommand comm = new SqlCommand();
                SqlHelper.ExecuteNonQuery(conn, CommandType.Text, strSql);
            }
            catch (Exception ex)
            {
                // Unlike the other query methods, failures are rethrown here and reach
                // butYesDelete_Click.
                throw;
            }
        }
        #endregion Query

        #region UI Events

        protected void btnAddNew_Click(object sender, EventArgs e)
        {
            RefreshControl();
        }
        protected void btnCancel_Click(object sender, EventArgs e)
        {
            RefreshControl();
        }
        /// <summary>
        /// Saves first, then clears the form and rebinds, so the grid shows the change and the form
        /// returns to new-entry mode.
        /// </summary>
        protected void btnSave_Click(object sender, EventArgs e)
        {
            SaveData();
            RefreshControl();
            BindGrid(ContactID, Convert.ToInt32(MaskLanguage));
        }

        protected void btnDelete_Click(object sender, EventArgs e)
        {
            // Acts only when a record has been loaded into the form by the EditRow command.
            if (!hfSecureId.Value.Equals("-1"))
            {
                hfDeleteId.Value = hfSecureId.Value;
                Question.Visible = true;
            }               
        }

        protected void butYesDelete_Click(object sender, EventArgs e)
        {
            // Uses the id stored by the DeleteRow command or the Delete button. Resetting
            // hfDeleteId afterwards stops a repeated click from acting on the same id. The panel
            // stays hidden because Page_Load hid it on this postback.
            Delete(Convert.ToInt32(hfDeleteId.Value));
            RefreshControl();
            BindGrid(ContactID, Convert.ToInt32(MaskLanguage));
            hfDeleteId.Value = "-1";
        }

        protected void butNoDelete_Click(object sender, EventArgs e)
        {
            // Page_Load has already hidden the panel on this postback; this only confirms it, and
            // hfDeleteId keeps the old id.
            Question.Visible = false;
        }

        #endregion UI Events
    }
}
