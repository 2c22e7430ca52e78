/*
 * Lists and edits the secure-area login records of one contact, taken from the ContactID query
 * value. Page_Load labels the controls, binds the grid on first load and builds the address tab
 * bar. A row's EditRow command copies that record into the edit fields. Saving validates the
 * password pair, then either disables the record or resets it through a helper, may update the
 * contact's password, clears the fields and rebinds the grid. The edit fields are the only state
 * shared between the grid command and the save and cancel buttons, and they carry it across
 * postbacks.
 */
namespace Renmenex.Contact.UI.tool.Address
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using Renmenex.ContentUpdate;
    using Renmenex.Contact.UI.Address.controls;
    using Microsoft.ApplicationBlocks.Data;


    public partial class SecureAreaLoginCuForm : System.Web.UI.Page
    {
        #region Declaration

        /// <summary>
        /// Stays 0 when ContactID is missing, empty or not an integer, and the grid is then bound
        /// for contact 0.
        /// </summary>
        private int loginContactId = 0;
        protected int maskLanguage;
        protected Renmenex.Labelling.Labelling cuLabelling;

        #endregion Declaration

        #region Page Control

        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        protected global::System.Web.UI.HtmlControls.HtmlForm FormSecureAreaLogin;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected global::Renmenex.Contact.UI.Address.controls.TabBar TabBar1;
        protected global::Activity_infocontrols_AddressInfo AddrInfo;
        protected global::System.Web.UI.WebControls.GridView grdSecureLogin;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl spnComparePassword;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl SecureEditTitle;
        protected global::System.Web.UI.WebControls.HiddenField hfContactLoginFormId;
        protected global::System.Web.UI.WebControls.Label lblContactId;
        protected global::System.Web.UI.WebControls.TextBox txtContactId;
        protected global::System.Web.UI.WebControls.Label lblFormId;
        protected global::System.Web.UI.WebControls.TextBox txtFormId;
        protected global::System.Web.UI.WebControls.Label lblLastLoginFail;
        protected global::System.Web.UI.WebControls.TextBox txtLastLoginFail;
        protected global::System.Web.UI.WebControls.Label lblTotalLoginFail;
        protected global::System.Web.UI.WebControls.TextBox txtTotalLoginFail;
        protected global::System.Web.UI.WebControls.Label lblPassword;
        protected global::System.Web.UI.WebControls.TextBox txtPassword;
        protected global::System.Web.UI.WebControls.Label lblConfirmPassword;
        protected global::System.Web.UI.WebControls.TextBox txtConfirmPassword;
        protected global::System.Web.UI.WebControls.Label lblLoginDisable;
        protected global::System.Web.UI.WebControls.CheckBox chkDisable;
        protected global::System.Web.UI.WebControls.Button btnSave;
        protected global::System.Web.UI.WebControls.Button btnCancel;

        #endregion Page Control

        #region EventHandler

        protected void Page_Load(object sender, EventArgs e)
        {
            // Not wrapped in a try, unlike the other pages here, so a failure reading the UI
            // language stops the page.
            this.maskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            this.cuLabelling = new Renmenex.Labelling.Labelling(this.maskLanguage);
            this.Labelling();

            if (Request.QueryString["ContactID"] != null && Request.QueryString["ContactID"] != "")
            {
                int.TryParse(Request.QueryString["ContactID"], out this.loginContactId);
            }

            // Binding only on first load keeps the grid's state on postbacks; btnSave_Click
            // rebinds after a successful save.
            if (!this.Page.IsPostBack)
            {
                this.BindGrid();
            }

            // The tab bar is rebuilt on every request, postbacks included, with the contact id as
            // text.
            Renmenex.Contact.UI.Address.Address.AddressTabBar(TabBar1, this.cuLabelling, loginContactId.ToString());
            TabBar1.SetSelectedTabBasedOnCaption(this.cuLabelling.getString("SecureAraLoginPage"));
            TabBar1.SelectedTab = 2;
        }

        /// <summary>
        /// On each bind, header links get their text from the labels, and in data rows the Disable
        /// column is turned into a yes or no label. A null Disable value leaves the label text as
        /// the template set it.
        /// </summary>
        protected void grdSecureLogin_ItemDataBound(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.Header)
            {
                LinkButton lb = (LinkButton)e.Row.FindControl("lnkContactId");
                lb.Text = this.cuLabelling.getString("ContactIdLabel");

                lb = (LinkButton)e.Row.FindControl("lnkFormId");
                lb.Text = this.cuLabelling.getString("FormId");

                lb = (LinkButton)e.Row.FindControl("lnkLastLoginFail");
                lb.Text = this.cuLabelling.getString("LastLoginFailLabel");

                lb = (LinkButton)e.Row.FindControl("lnkTotalLoginFail");
                lb.Text = this.cuLabelling.getString("TotalLoginFailLabel");

                lb = (LinkButton)e.Row.FindControl("lnkDisable");
                lb.Text = this.cuLabelling.getString("Blocked");
            }

            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                DataRowView drview = (DataRowView)e.Row.DataItem;
                Label lbl = (Label)e.Row.FindControl("lblDisable");

                // A database null arrives as DBNull, not null, so both are checked before
                // Convert.ToBoolean is called.
                if (drview["Disable"] != null && drview["Disable"] != DBNull.Value)
                {
                    lbl.Text = (Convert.ToBoolean(drview["Disable"]) == true) ? this.cuLabelling.getString("SecureYesFieldLabel") : this.cuLabelling.getString("SecureNoFieldLabel");
                }
            }
        }

        /// <summary>
        /// EditRow expects the command argument to be the record's ContactLoginFormId as an
        /// integer. An unknown id yields a null row, and the fields then stay as they were.
        /// </summary>
        protected void grdSecureLogin_RowCommand(object sender, GridViewCommandEventArgs e)
        {
            if (e.CommandName.Equals("EditRow"))
            {
                int id = Convert.ToInt32(e.CommandArgument);
                DataRow dr = this.GetContactLoginFormById(id);
                this.AssignDataToControl(dr);
            }
        }

        /// <summary>
        /// The record is saved while the fields still hold its values; only then are the fields
        /// cleared and the grid rebound to show the stored state. A failed validation only shows
        /// the mismatch message and keeps the entered values.
        /// </summary>
        protected void btnSave_Click(object sender, EventArgs e)
        {
            if (this.ValidateForm())
            {
                this.SaveData();
                this.RefreshControl();

                this.BindGrid();
            }
        }

        protected void btnCancel_Click(object sender, EventArgs e)
        {
            // Clears the edit fields without saving anything.
            this.RefreshControl();
        }
        #endregion EventHandler  

        #region Private Method

        /// <summary>
        /// Does nothing when both the contact and form id are empty. Whether the form keeps its own
        /// password decides where the entered password goes. With a per-form password, it is passed
        /// to the disable procedure or the reset helper. Otherwise those calls get an empty
        /// password, and a non-empty entry is stored on the contact instead. Errors are logged and
        /// rethrown, so btnSave_Click skips clearing the fields and rebinding.
        /// </summary>
        private void SaveData()
        {
            try
            {
                if (System.String.IsNullOrEmpty(txtContactId.Text) && System.String.IsNullOrEmpty(txtFormId.Text)) return;

                Formfield fieldOpFunc = new Formfield();
                int formId = 0;
                // A non-numeric form id leaves formId at 0 for the password check, while the raw
                // text is still what is sent to the database.
                int.TryParse(txtFormId.Text, out formId);
                bool isDifferentPassword = fieldOpFunc.IsDifferentPasswordInForm(formId);
                // Only the disable procedure uses this connection; the reset helper and
                // Contact.Save are not given it.
                using (SqlConnection con = new SqlConnection(Renmenex.ContentUpdate.Utility.ConnString))
                {
                    string confirmPassword = isDifferentPassword ? this.txtPassword.Text.Trim() : "";
                    if (chkDisable.Checked)
                    {
                        SqlParameter[] param = new SqlParameter[3]
                        {
                            new SqlParameter("@ContactId", txtContactId.Text),
                            new SqlParameter("@FormId", txtFormId.Text),
                            new SqlParameter("@Password", confirmPassword)
                        };
                        SqlHelper.ExecuteNonQuery(con, CommandType.StoredProcedure, "NL_Disable_Contact_LoginForm", param);
                    }
                    else
                    {
                        UtilCommon.ResetContactLoginForm(txtContactId.Text, txtFormId.Text, confirmPassword);
                    }

                    if (!isDifferentPassword && txtPassword.Text.Trim() != string.Empty)
                    {
                        //save/update same password to all same contact's form
                        Contact contact = new Contact(txtContactId.Text.Trim());
                        contact.Password = txtPassword.Text.Trim();
                        contact.Save();
                    }
                }
            }
            catch (Exception ex)
            {
                DevLog.Write("[SecureAreaLoginCuForm.aspx.cs].SaveData", ex.Message);
                throw;
            }
        }

        /// <summary>
        /// Passes when both ids are empty, when both password fields are empty, or when the trimmed
        /// entries match exactly; otherwise it shows the mismatch message. Example: "abc " and
        /// "abc" pass after trimming, while "abc" and "Abc" fail.
        /// </summary>
        private bool ValidateForm()
        {
            bool isComparePass = false;

            string password = this.txtPassword.Text.Trim();
            string confirmPassword = this.txtConfirmPassword.Text.Trim();

            if (System.String.IsNullOrEmpty(txtContactId.Text) && System.String.IsNullOrEmpty(txtFormId.Text))
                isComparePass = true;
            else if (System.String.IsNullOrEmpty(password) && System.String.IsNullOrEmpty(confirmPassword))
                isComparePass = true;
            else
                isComparePass = confirmPassword.Equals(password);

            this.spnComparePassword.Visible = !isComparePass;

            return isComparePass;
        }

        /// <summary>
        /// Clears the edit fields and hides the mismatch message; the hidden record id goes back to
        /// -1, and the password boxes are not touched here.
        /// </summary>
        private void RefreshControl()
        {
            this.hfContactLoginFormId.Value = "-1";
            this.txtContactId.Text = System.String.Empty;
            this.txtFormId.Text = System.String.Empty;
            this.txtLastLoginFail.Text = System.String.Empty;
            this.txtTotalLoginFail.Text = System.String.Empty;
            this.chkDisable.Checked = false;
            this.spnComparePassword.Visible = false;
        }

        /// <summary>
        /// A null row, as returned for an unknown id or a failed query, leaves every field
        /// unchanged.
        /// </summary>
        private void AssignDataToControl(DataRow dr)
        {
            if (dr != null)
            {
                this.hfContactLoginFormId.Value = dr["ContactLoginFormId"].ToString();
                this.txtContactId.Text = dr["ContactId"].ToString();
                this.txtFormId.Text = dr["FormId"].ToString();
                this.txtLastLoginFail.Text = dr["LastLoginFail"].ToString();
                this.txtTotalLoginFail.Text = dr["TotalLoginFail"].ToString();
                this.chkDisable.Checked = Convert.ToBoolean(dr["Disable"]) ? true : false;
            }
        }

        /// <summary>
        /// Loads the record through the by-id procedure into a DataTable and returns its first row.
        /// It returns null when no row matches, or when any exception occurs, after logging the
        /// message.
        /// </summary>
        private DataRow GetContactLoginFormById(int id)
        {
            try
            {
                DataRow result = null;

                using (SqlConnection con = new SqlConnection(Renmenex.ContentUpdate.Utility.ConnString))
                {
                    SqlParameter[] paramName = new SqlParameter[] { new SqlParameter("@ContactLoginFormId", id) };
                    SqlDataReader dataReader = SqlHelper.ExecuteReader(con, CommandType.Text, "exec NL_Get_Contact_LoginForm_ById @ContactLoginFormId", paramName);
                    DataTable dataTable = new DataTable();
                    dataTable.Load(dataReader);
                    result = dataTable.Rows.Count > 0 ? dataTable.Rows[0] : null;
                }

                return result;
            }
            catch (Exception ex)
            {
                DevLog.Write("[SecureAreaLoginCuForm.aspx.cs].GetContactLoginFormById", ex.Message);
                return null;
            }
        }

        private void Labelling()
        {
            this.TitleLabel.InnerText = this.cuLabelling.getString("SecureAraLoginPage");
            this.SecureEditTitle.InnerText = this.cuLabelling.getString("SecureAraLoginPage");
            this.lblContactId.Text = this.cuLabelling.getString("ContactIdLabel");
            this.lblFormId.Text = this.cuLabelling.getString("FormId");
            this.lblLastLoginFail.Text = this.cuLabelling.getString("LastLoginFailLabel");
            this.lblTotalLoginFail.Text = this.cuLabelling.getString("TotalLoginFailLabel");
            this.lblPassword.Text = this.cuLabelling.getString("SecurePasswordFieldLabel");
            this.lblConfirmPassword.Text = this.cuLabelling.getString("SecureConfirmPasswordFieldLabel");
            this.lblLoginDisable.Text = this.cuLabelling.getString("Blocked");
            this.spnComparePassword.InnerHtml = this.cuLabelling.getString("SecureComparePassFieldLabel");
            this.btnSave.Text = this.cuLabelling.getString("SaveButton");
            this.btnCancel.Text = this.cuLabelling.getString("CancelButton");
        }

        /// <summary>
        /// If the list query fails, the table is null and the grid binds with no rows.
        /// </summary>
        private void BindGrid()
        {
            DataTable dt = GetListSecureArea();
            this.grdSecureLogin.DataSource = dt;
            this.grdSecureLogin.DataBind();
        }

        /// <summary>
        /// Reads all login records of loginContactId through NL_Get_Contact_LoginForm. A failure is
        /// logged and gives null instead of an exception.
        /// </summary>
        private DataTable GetListSecureArea()
        {
            try
            {
                DataTable result = new DataTable();

                using (SqlConnection con = new SqlConnection(Renmenex.ContentUpdate.Utility.ConnString))
                {
                    SqlParameter[] paramName = new SqlParameter[] { new SqlParameter("@ContactId", this.loginContactId) };
                    SqlDataReader dataReader = SqlHelper.ExecuteReader(con, CommandType.StoredProcedure, "NL_Get_Contact_LoginForm", paramName);
                    result.Load(dataReader);
                    dataReader.Close();
                }                

                return result;
            }
            catch (Exception ex)
            {
                DevLog.Write("[SecureAreaLoginCuForm.aspx.cs].GetListSecureArea", ex.Message);
                return null;
            }
        }

        #endregion Private Method   
    }
}
