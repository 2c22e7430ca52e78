/*
 * Runs an admin page that lists form definitions (password rules and user messages per form) in a
 * grid and lets the user edit, save or delete them, with every query scoped to the current UI
 * language. Page_Load must run first on each request: it resolves the language, sets localized
 * captions and reads ContactID, and the later control events depend on that. Stored procedures
 * called through SqlHelper do all reads and writes. Two hidden fields carry state across
 * postbacks: hfFormId holds the definition being edited and hfDeleteId holds the one awaiting
 * confirmation, and "-1" in either means nothing is selected. After a save or a confirmed delete,
 * the editor is cleared and the grid is rebound.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.ContentUpdate;
using Renmenex.Contact.UI.Address.controls;
using Renmenex.Labelling;

namespace Renmenex.Contact.UI.Address
{
    public partial class FormManagement : System.Web.UI.Page
    {
        /// <summary>
        /// Language id kept as a string; it is parsed back with Convert.ToInt32 for each query and
        /// passed as text to the save procedure.
        /// </summary>
        protected string MaskLanguage;
        /// <summary>
        /// Caption lookup for the current language; every visible caption on the page and in the
        /// grid header comes from its getString.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// Stays 0 when the query value is missing or empty, and also when it is not numeric,
        /// because TryParse writes 0 on failure.
        /// </summary>
        protected int ContactID;

        protected void Page_Load(object sender, EventArgs e)
        {
            // Set before the try so that a failing identity lookup leaves the language at "0".
            MaskLanguage = "0";
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
                CULabelling = new Renmenex.Labelling.Labelling( Convert.ToInt32( MaskLanguage ));
            }
            catch { }

            // Runs on postbacks too, so the captions are set again from the labelling lookup on
            // every request.
            Labelling();

            ContactID = 0;
            if (Request.QueryString["ContactID"] != null && Request.QueryString["ContactID"] != "")
            {
                // For example, "42" gives 42 and "abc" gives 0.
                Int32.TryParse(Request.QueryString["ContactID"], out ContactID);
            }

            // The grid is bound only on the first load; on postbacks it keeps its rows until a
            // save or a confirmed delete rebinds it.
            if (!Page.IsPostBack)
            {
                BindGrid(null, Convert.ToInt32(MaskLanguage));
            }
            // Hidden on every load; RowCommand and btnDelete_Click run after Page_Load and show it
            // again, so the confirmation appears only in the response to the request that asked
            // for it.
            ShowHideQuestionPanel(false);
            // An empty contact id is passed, so the single tab links to
            // "../FormManagement.aspx?ContactID=".
            FormManagementTabBar(TabBar1, CULabelling, "");
        }

        /// <summary>
        /// Builds captions and links as two parallel lists, matched by index, then copies them into
        /// the tab bar as arrays.
        /// </summary>
        public static void FormManagementTabBar(TabBar tabBar, Renmenex.Labelling.Labelling CULabelling, string contactID)
        {
            List<string> tabs = new List<string>();
            List<string> tabLinks = new List<string>();

            tabs.Add(CULabelling.getString("FormManagementLabel"));
            // The contact id is appended as is, for example "42" gives
            // "../FormManagement.aspx?ContactID=42".
            tabLinks.Add("../FormManagement.aspx?ContactID=" + contactID);

            tabBar.TabCaption = tabs.ToArray();
            tabBar.TabLinks = tabLinks.ToArray();
            tabBar.Visible = true;
        }

        /// <summary>
        /// Sets the title, button and editor captions from the labelling lookup; grid header
        /// captions are set separately in grdForm_RowDataBound.
        /// </summary>
        private void Labelling()
        {
            TitleLabel.InnerText = CULabelling.getString("FormManagementLabel");
            FormManagementEditTitle.InnerText = CULabelling.getString("FormManagementEditLabel");

            btnAddNew.Text = CULabelling.getString("NewEntryButton");
            btnSave.Text = CULabelling.getString("SaveButton");
            btnCancel.Text = CULabelling.getString("CancelButton");
            btnDelete.Text = CULabelling.getString("DeleteButton");

            lblFormName.Text = CULabelling.getString("FormManagementFormNameLabel");
            lblPasswordLengthInt.Text = CULabelling.getString("PassLengthIntLabel");
            lblPasswordLengthMax.Text = CULabelling.getString("PassLengthMaxLabel");
            lblPasswordHisCheck.Text = CULabelling.getString("PasswordHistCheckLabel");
            lblPasswordExprire.Text = CULabelling.getString("PasswordExprireLabel");
            lblPasswordIncludeCharacter.Text = CULabelling.getString("PasswordIncludeCharacterLabel");
            lblPasswordIncludeNumber.Text = CULabelling.getString("PasswordIncludeNumberLabel");
            lblPasswordIncludeSpecCharacter.Text = CULabelling.getString("PasswordIncludeSpecCharacterLabel");
            lblPassIncludeUpLow.Text = CULabelling.getString("PasswordIncludeUpLowLabel");
            lblPasswordFailedTry.Text = CULabelling.getString("PasswordFailedTryLabel");
            lblPassExpireNotify.Text = CULabelling.getString("PassExpireNotifyLabel");
            lblMesgError.Text = CULabelling.getString("FormMesgErrorLabel");
            lblMesgAccountLock.Text = CULabelling.getString("FormMesgAccountLockLabel");
            lblMesgPasswordExpire.Text = CULabelling.getString("FormMesgPasswordExpireLabel");

            lblDataForm.Text = CULabelling.getString("FormDataFormLabel");
            
            lblDeleteQuestion.InnerText = CULabelling.getString("FormDelQuestionFieldLabel");
        }

        /// <summary>
        /// The Question panel holds the delete confirmation with its Yes and No buttons.
        /// </summary>
        private void ShowHideQuestionPanel(bool f)
        {
            Question.Visible = f;
        }

        /// <summary>
        /// Fires once for each grid row: the header row gets localized column captions, and each
        /// data row turns its four include flags into Yes or No text.
        /// </summary>
        protected void grdForm_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            DataRowView drv = null;
            if (e.Row.RowType == DataControlRowType.Header)
            {
                LinkButton fieldId = (LinkButton)e.Row.FindControl("lnkID");
                // This header caption is a literal and is not localized.
                fieldId.Text = "ID";

                LinkButton formName = (LinkButton)e.Row.FindControl("lnkForm");
                formName.Text = CULabelling.getString("FormManagementFormNameLabel");

                LinkButton passLengthInt = (LinkButton)e.Row.FindControl("lnkPassLengthInt");
                passLengthInt.Text = CULabelling.getString("PassLengthIntLabel");

                LinkButton passLengthMax = (LinkButton)e.Row.FindControl("lnkPassLengthMax");
                passLengthMax.Text = CULabelling.getString("PassLengthMaxLabel");

                LinkButton passHisCheck = (LinkButton)e.Row.FindControl("lnkPassHisCheck");
                passHisCheck.Text = CULabelling.getString("PasswordHistCheckLabel");

                LinkButton passExprire = (LinkButton)e.Row.FindControl("lnkPassExprire");
                passExprire.Text = CULabelling.getString("PasswordExprireLabel");

                LinkButton passIncludeCharacter = (LinkButton)e.Row.FindControl("lnkPassIncludeCharacter");
                passIncludeCharacter.Text = CULabelling.getString("PasswordIncludeCharacterLabel");

                LinkButton passIncludeNumber = (LinkButton)e.Row.FindControl("lnkPassIncludeNumber");
                passIncludeNumber.Text = CULabelling.getString("PasswordIncludeNumberLabel");

                LinkButton passIncludeSpecCharacter = (LinkButton)e.Row.FindControl("lnkPassIncludeSpecCharacter");
                passIncludeSpecCharacter.Text = CULabelling.getString("PasswordIncludeSpecCharacterLabel");

                LinkButton passIncludeUpLow = (LinkButton)e.Row.FindControl("lnkPassIncludeUpLow");
                passIncludeUpLow.Text = CULabelling.getString("PasswordIncludeUpLowLabel");

                LinkButton passFailedTry = (LinkButton)e.Row.FindControl("lnkPassFailedTry");
                passFailedTry.Text = CULabelling.getString("PasswordFailedTryLabel");

                LinkButton passExpireNotify = (LinkButton)e.Row.FindControl("lnkPassExpireNotify");
                passExpireNotify.Text = CULabelling.getString("PassExpireNotifyLabel");

                LinkButton lnkDataForm = (LinkButton)e.Row.FindControl("lnkDataForm");
                lnkDataForm.Text = CULabelling.getString("FormDataFormLabel");
            }

            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                // Each item is a DataRowView because the grid is bound to the DataTable returned
                // by GetFormData.
                drv = (DataRowView)e.Row.DataItem;

                Label passIncludeCharacter = (Label)e.Row.FindControl("lblPassIncludeCharacter");
                if (drv["password_incl_character"] != null)
                {
                    // For example, a true value shows the YesLabel text and false shows NoLabel;
                    // the other three flags follow the same pattern.
                    passIncludeCharacter.Text = Convert.ToBoolean(drv["password_incl_character"]) ? CULabelling.getString("YesLabel") : CULabelling.getString("NoLabel");
                }

                Label passIncludeNumber = (Label)e.Row.FindControl("lblPassIncludeNumber");
                if (drv["password_incl_number"] != null)
                {
                    passIncludeNumber.Text = Convert.ToBoolean(drv["password_incl_number"]) ? CULabelling.getString("YesLabel") : CULabelling.getString("NoLabel");
                }

                Label passIncludeSpecCharacter = (Label)e.Row.FindControl("lblPassIncludeSpecCharacter");
                if (drv["password_incl_specialcharacter"] != null)
                {
                    passIncludeSpecCharacter.Text = Convert.ToBoolean(drv["password_incl_specialcharacter"]) ? CULabelling.getString("YesLabel") : CULabelling.getString("NoLabel");
                }

                Label passIncludeUpLow = (Label)e.Row.FindControl("lblPassIncludeUpLow");
                if (drv["password_incl_upperlowercase"] != null)
                {
                    passIncludeUpLow.Text = Convert.ToBoolean(drv["password_incl_upperlowercase"]) ? CULabelling.getString("YesLabel") : CULabelling.getString("NoLabel");
                }
            }            
        }

        /// <summary>
        /// CommandArgument carries the form definition id. EditRow loads that definition into the
        /// editor, while DeleteRow only records the id and asks for confirmation; no data is
        /// deleted here.
        /// </summary>
        protected void grdForm_RowCommand(object sender, GridViewCommandEventArgs e)
        {
            if (e.CommandName.Equals("EditRow"))
            {
                int id = Convert.ToInt32(e.CommandArgument);
                // Queries with the id instead of null; only the first returned row is used, and an
                // empty result leaves the editor unchanged.
                DataTable dt = GetFormData(id, Convert.ToInt32(MaskLanguage));
                if (dt.Rows.Count > 0)
                {
                    AssignDataToControl(dt.Rows[0]);
                }
            }
            else if (e.CommandName.Equals("DeleteRow"))
            {
                int id = Convert.ToInt32(e.CommandArgument);
                hfDeleteId.Value = id.ToString();
                ShowHideQuestionPanel(true);
            }
        }

        /// <summary>
        /// Copies one row into the editor. Setting hfFormId to the row's id makes a later save send
        /// that id and makes btnDelete_Click act on it.
        /// </summary>
        private void AssignDataToControl(DataRow dr)
        {
            if (dr != null)
            {

                hfFormId.Value = dr["form_data_formdefinition_id"].ToString();
                txtFormName.Text = dr["FormName"].ToString();
                txtPasswordLengthInt.Text = dr["password_length_int"].ToString();
                txtPasswordLengthMax.Text = dr["password_length_max"].ToString();
                txtPasswordHisCheck.Text = dr["password_history_check"].ToString();
                txtPasswordExprire.Text = dr["password_expire"].ToString();

                // Each flag sets its checkbox; a flag skipped here keeps whatever state the
                // checkbox already had.
                if (dr["password_incl_character"] != null) chkPasswordIncludeCharacter.Checked = Convert.ToBoolean(dr["password_incl_character"]) ? true : false;
                if (dr["password_incl_number"] != null) chkPasswordIncludeNumber.Checked = Convert.ToBoolean(dr["password_incl_number"]) ? true : false;
                if (dr["password_incl_specialcharacter"] != null) chkPasswordIncludeSpecCharacter.Checked = Convert.ToBoolean(dr["password_incl_specialcharacter"]) ? true : false;
                if (dr["password_incl_upperlowercase"] != null) chkPassIncludeUpLow.Checked = Convert.ToBoolean(dr["password_incl_upperlowercase"]) ? true : false;

                txtPasswordFailedTry.Text = dr["password_failed_try"].ToString();
                txtPassExpireNotify.Text = dr["password_expire_notify"].ToString();

                txtMesgError.InnerText = dr["ErrorMessage"].ToString();
                txtMesgAccountLock.InnerText = dr["AccountLockMessage"].ToString();
                txtMesgPasswordExpire.InnerText = dr["PasswordExpiredMessage"].ToString();

                // The linked data form id is edited as plain text; SaveData sends it back as null
                // when the box is empty.
                txtDataForm.Text = dr["fk_form_data_Form_id"].ToString();
            }
        }

        /// <summary>
        /// Returns the editor to its blank state and sets both hidden ids to "-1", the value
        /// btnDelete_Click checks to mean no definition is selected.
        /// </summary>
        private void RefreshControl()
        {
            hfFormId.Value = "-1";
            hfDeleteId.Value = "-1";
            txtFormName.Text = string.Empty;
            txtPasswordLengthInt.Text = string.Empty;
            txtPasswordLengthMax.Text = string.Empty;
            txtPasswordHisCheck.Text = string.Empty;
            txtPasswordExprire.Text = string.Empty;
            chkPasswordIncludeCharacter.Checked = false;
            chkPasswordIncludeNumber.Checked = false;
            chkPasswordIncludeSpecCharacter.Checked = false;
            chkPassIncludeUpLow.Checked = false;
            txtPasswordFailedTry.Text = string.Empty;
            txtPassExpireNotify.Text = string.Empty;
            txtMesgError.InnerText = string.Empty;
            txtMesgAccountLock.InnerText = string.Empty;
            txtMesgPasswordExpire.InnerText = string.Empty;
            txtDataForm.Text = string.Empty;
        }

        /// <summary>
        /// Callers pass null to list all definitions for the language.
        /// </summary>
        private void BindGrid(int? id, int langId)
        {
            grdForm.DataSource = GetFormData(id, langId);
            grdForm.DataBind();
        }

        /// <summary>
        /// A null id is used for the full list (BindGrid) and a concrete id for one definition
        /// (edit). Load reads the reader to the end into a DataTable so the reader and connection
        /// can close before return; if the query throws, the method returns null.
        /// </summary>
        public DataTable GetFormData(int? id, int langId)
        {
            SqlConnection objConnection = null;
            SqlParameter[] arParms = new SqlParameter[2];
            arParms[0] = new SqlParameter("@FormDefinitionId", (object)id);
            arParms[1] = new SqlParameter("@fk_language_id", (object)langId);

            SqlDataReader sdr = null;

            try
            {
                objConnection = new SqlConnection(Renmenex.ContentUpdate.Utility.ConnString);
                SqlCommand objCommand = new SqlCommand();
                sdr = SqlHelper.ExecuteReader(objConnection, CommandType.StoredProcedure, "udsp_CU_GET_FORM_Data_FormDefinition", arParms);

                DataTable dt = new DataTable();
                dt.Load(sdr);
                sdr.Close();
                return dt;
            }
            catch (Exception)
            {
                if (sdr != null) sdr.Close();
                return null;
            }
            finally
            {
                // Runs on both the success path and the error path, so the connection is closed
                // either way.
                if (objConnection != null) objConnection.Close();
            }
        }

        /// <summary>
        /// Gathers all 17 editor values into procedure parameters. The id is whatever hfFormId
        /// holds, which is "-1" after Add New or Cancel, and the language is MaskLanguage.
        /// </summary>
        private void SaveData( )
        {
            SqlConnection objConnection;
            SqlParameter[] arParms = new SqlParameter[17];
            arParms[0] = new SqlParameter("@FormDefinitionId", hfFormId.Value);
            // An empty data form box sends null, while every other empty text box below sends an
            // empty string.
            arParms[1] = new SqlParameter("@fk_form_data_Form_id", !string.IsNullOrEmpty(txtDataForm.Text) ? txtDataForm.Text : null);
            arParms[2] = new SqlParameter("@password_length_int", !string.IsNullOrEmpty(txtPasswordLengthInt.Text) ? txtPasswordLengthInt.Text : string.Empty);
            arParms[3] = new SqlParameter("@password_length_max", !string.IsNullOrEmpty(txtPasswordLengthMax.Text) ? txtPasswordLengthMax.Text : string.Empty);
            arParms[4] = new SqlParameter("@password_history_check", !string.IsNullOrEmpty(txtPasswordHisCheck.Text) ? txtPasswordHisCheck.Text : string.Empty);
            arParms[5] = new SqlParameter("@password_expire", !string.IsNullOrEmpty(txtPasswordExprire.Text) ? txtPasswordExprire.Text : string.Empty);
            // The four checkboxes are sent as booleans.
            arParms[6] = new SqlParameter("@password_incl_character", chkPasswordIncludeCharacter.Checked);
            arParms[7] = new SqlParameter("@password_incl_number", chkPasswordIncludeNumber.Checked);
            arParms[8] = new SqlParameter("@password_incl_specialcharacter", chkPasswordIncludeSpecCharacter.Checked);
            arParms[9] = new SqlParameter("@password_incl_upperlowercase", chkPassIncludeUpLow.Checked);
            arParms[10] = new SqlParameter("@password_failed_try", !string.IsNullOrEmpty(txtPasswordFailedTry.Text) ? txtPasswordFailedTry.Text : string.Empty);
            arParms[11] = new SqlParameter("@password_expire_notify", !string.IsNullOrEmpty(txtPassExpireNotify.Text) ? txtPassExpireNotify.Text : string.Empty);
            arParms[12] = new SqlParameter("@FormName", !string.IsNullOrEmpty(txtFormName.Text) ? txtFormName.Text : string.Empty);
            arParms[13] = new SqlParameter("@fk_language_id", MaskLanguage);
            arParms[14] = new SqlParameter("@ErrorMessage", !string.IsNullOrEmpty(txtMesgError.InnerText) ? txtMesgError.InnerText : string.Empty);
            arParms[15] = new SqlParameter("@AccountLockMessage", !string.IsNullOrEmpty(txtMesgAccountLock.InnerText) ? txtMesgAccountLock.InnerText : string.Empty);
            arParms[16] = new SqlParameter("@PasswordExpiredMessage", !string.IsNullOrEmpty(txtMesgPasswordExpire.InnerText) ? txtMesgPasswordExpire.InnerText : string.Empty);

            try
            {
                objConnection = new SqlConnection(Renmenex.ContentUpdate.Utility.ConnString);
                SqlCommand objCommand = new SqlCommand();
                SqlHelper.ExecuteNonQuery(objConnection, CommandType.StoredProcedure, "udsp_CU_Save_FORM_Data_FormDefinition", arParms);
            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// Sends the single id to the delete procedure; it is called only after the user confirms.
        /// </summary>
        private void DeleteData( int id )
        {
            SqlConnection objConnection;
            SqlParameter[] arParms = new SqlParameter[1];
            arParms[0] = new SqlParameter("@FormDefinitionId", (object)id);

            try
            {
                objConnection = new SqlConnection(Renmenex.ContentUpdate.Utility.ConnString);
                SqlCommand objCommand = new SqlCommand();
                SqlHelper.ExecuteNonQuery(objConnection, CommandType.StoredProcedure, "udsp_CU_Delete_FORM_Data_FormDefinition", arParms);
            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// Clears the editor so the next save is sent with id "-1".
        /// </summary>
        protected void btnAddNew_Click(object sender, EventArgs e)
        {
            RefreshControl();
        }

        protected void btnSave_Click(object sender, EventArgs e)
        {
            // Order matters: SaveData reads the editor before RefreshControl clears it, and the
            // rebind then shows the saved values in the grid.
            this.SaveData();
            RefreshControl();
            BindGrid(null, Convert.ToInt32(MaskLanguage));
        }

        protected void btnCancel_Click(object sender, EventArgs e)
        {
            // Drops any edits and the current selection without touching stored data.
            RefreshControl();
        }

        /// <summary>
        /// Acts only when a definition is loaded; it copies that id into hfDeleteId, which
        /// butYesDelete_Click reads after confirmation.
        /// </summary>
        protected void btnDelete_Click(object sender, EventArgs e)
        {
            if (!hfFormId.Value.Equals("-1"))
            {
                hfDeleteId.Value = hfFormId.Value;
                ShowHideQuestionPanel(true);
            }
        }

        protected void butYesDelete_Click(object sender, EventArgs e)
        {
            // Deletes the id stored by grdForm_RowCommand or btnDelete_Click; the panel itself is
            // already hidden by Page_Load on this postback.
            DeleteData(Convert.ToInt32(hfDeleteId.Value));
            RefreshControl();
            BindGrid(null, Convert.ToInt32(MaskLanguage));
            hfDeleteId.Value = "-1";
        }

        protected void butNoDelete_Click(object sender, EventArgs e)
        {
            // Only hides the panel; hfDeleteId keeps the pending id until the next reset.
            ShowHideQuestionPanel(false);
        }
    }
}
