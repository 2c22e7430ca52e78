/*
 * Lets a user edit the IP restriction rows of one form, chosen by the "form" query string value.
 * Page_Load sets every label in the current UI language and rebinds the grid on every request.
 * Choosing a grid row's edit command copies that row into the text boxes. Save sends all fields to
 * an update procedure. Delete only shows a confirmation panel, and its yes button calls the delete
 * procedure. After a successful save, or after any delete attempt, the fields are cleared and the
 * grid is reloaded. FormId is set in Page_Load, which ASP.NET runs before the button click events.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Renmenex.ContentUpdate;
using Renmenex.Contact;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Contact.UI.Address.controls {
    public class FormIPRestriction : System.Web.UI.UserControl {
        /// <summary>
        /// Dataset last bound by LoadGrid.
        /// </summary>
        protected System.Data.DataSet DSTable;
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// Language id kept as a string; it stays "0" whenever Identity.UILanguageId cannot be
        /// read.
        /// </summary>
        protected string MaskLanguage;
        protected System.Web.UI.WebControls.TextBox txbFormID;
        protected System.Web.UI.WebControls.TextBox txbStatus;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lblId;
        protected System.Web.UI.WebControls.TextBox txtID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lblIP;
        protected System.Web.UI.WebControls.TextBox txtIP;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lblIPFrom;
        protected System.Web.UI.WebControls.TextBox txtIPFrom;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lblIPTo;
        protected System.Web.UI.WebControls.TextBox txtIPTo;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lblValidFrom;
        protected System.Web.UI.WebControls.TextBox txtValidFrom;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lblValidTo;
        protected System.Web.UI.WebControls.TextBox txtValidTo;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lblDisabled;
        protected System.Web.UI.WebControls.CheckBox chkDisabled;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lblError;
        protected System.Web.UI.WebControls.Button butSave;
        protected System.Web.UI.WebControls.Button butDelete;
        protected System.Web.UI.WebControls.Button butClear;
        protected System.Web.UI.WebControls.DataGrid TableGrid;
        protected System.Web.UI.WebControls.Panel Question;
        protected System.Web.UI.HtmlControls.HtmlGenericControl DeleteTitleLabel;
        protected System.Web.UI.WebControls.ImageButton DeleteCloseImageButton;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lblDeleteQuestion;
        protected System.Web.UI.WebControls.Button butYesDelete;
        protected System.Web.UI.WebControls.Button butNoDelete;

        protected void Page_Load(object sender, EventArgs e) {
            this.MaskLanguage = "0";
            try {
                // Any exception is swallowed, so the page still gets labels in language 0.
                this.MaskLanguage = Identity.UILanguageId.ToString();
            } catch {; }
            // TryParse leaves FormId at 0 when "form" is missing or not numeric. In that case the
            // grid lists form 0 rows and Save writes FormId 0.
            int.TryParse(Request.QueryString["form"], out this.FormId);
            this.CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(this.MaskLanguage));
            lblId.InnerText = this.CULabelling.getString("IDLabel");
            lblIP.InnerText = this.CULabelling.getString("IPLabel");
            lblIPFrom.InnerText = this.CULabelling.getString("IPFromLabel");
            lblIPTo.InnerText = this.CULabelling.getString("IPToLabel");
            lblValidFrom.InnerText = this.CULabelling.getString("ValidFromLabel");
            lblValidTo.InnerText = this.CULabelling.getString("ValidToLabel");
            this.lblDisabled.InnerText = this.CULabelling.getString("Disabled");
            lblDeleteQuestion.InnerHtml = this.CULabelling.getString("DeleteQuestionMessage");
            this.DeleteTitleLabel.InnerText = this.CULabelling.getString("DeleteButton");
            butDelete.Text = this.CULabelling.getString("DeleteButton");
            butClear.Text = this.CULabelling.getString("ClearButton");
            butSave.Text = this.CULabelling.getString("SaveButton");
            butNoDelete.Text = this.CULabelling.getString("NoButton");
            butYesDelete.Text = this.CULabelling.getString("YesButton");
            DeleteCloseImageButton.AlternateText = this.CULabelling.getString("CloseButton");
            // Column indexes 0 to 7 must match the grid's column order in the markup, because
            // FillGUIFields reads the cells by the same indexes.
            this.TableGrid.Columns[0].HeaderText = this.CULabelling.getString("IDLabel");
            this.TableGrid.Columns[1].HeaderText = this.CULabelling.getString("FormIdLabel");
            this.TableGrid.Columns[2].HeaderText = this.CULabelling.getString("IPLabel");
            this.TableGrid.Columns[3].HeaderText = this.CULabelling.getString("IPFromLabel");
            this.TableGrid.Columns[4].HeaderText = this.CULabelling.getString("IPToLabel");
            this.TableGrid.Columns[5].HeaderText = this.CULabelling.getString("ValidFromLabel");
            this.TableGrid.Columns[6].HeaderText = this.CULabelling.getString("ValidToLabel");
            this.TableGrid.Columns[7].HeaderText = this.CULabelling.getString("Disabled");
            // Runs on postbacks too, before the click handlers. Handlers that change data call
            // LoadGrid again so the grid shows the result.
            LoadGrid();
        }

        protected override void OnInit(EventArgs e) {
            InitializeComponent();
            base.OnInit(e);
        }

        private void InitializeComponent() {
            TableGrid.EditCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(TableGrid_EditCommand);
        }

        /// <summary>
        /// The edit command does not put the grid into edit mode; it only copies the row into the
        /// entry fields.
        /// </summary>
        void TableGrid_EditCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e) {
            FillGUIFields(e.Item);
        }

        protected void Clear_Click(object sender, EventArgs e) {
            // Redirecting to the same URL drops the posted values and view state but keeps the
            // query string, so the form id survives.
            Response.Redirect(Request.Url.AbsoluteUri);
        }

        /// <summary>
        /// Cell 1, the form id, is skipped because FormId always comes from the query string. Cell
        /// 0 is copied without removing &amp;nbsp;.
        /// </summary>
        private void FillGUIFields(System.Web.UI.WebControls.DataGridItem dataRow) {
            txtID.Text = dataRow.Cells[0].Text;
            txtIP.Text = RemoveNonBreakingSpace(dataRow.Cells[2].Text);
            txtIPFrom.Text = RemoveNonBreakingSpace(dataRow.Cells[3].Text);
            txtIPTo.Text = RemoveNonBreakingSpace(dataRow.Cells[4].Text);
            txtValidFrom.Text = RemoveNonBreakingSpace(dataRow.Cells[5].Text);
            txtValidTo.Text = RemoveNonBreakingSpace(dataRow.Cells[6].Text);
            bool disabled;
            // A cell text other than "True" or "False" (for example "&nbsp;") fails TryParse and
            // leaves the box unchecked.
            bool.TryParse(dataRow.Cells[7].Text, out disabled);
            chkDisabled.Checked = disabled;
            butDelete.Enabled = true;
        }
        private string RemoveNonBreakingSpace(string val) {
            string output = string.Empty;
            if(!string.IsNullOrEmpty(val))
                output = val.Replace("&nbsp;", "").Trim();
            return output;
        }
        private int FormId = 0;

        protected void Save_Click(object sender, EventArgs e) {
            System.Data.SqlClient.SqlParameter[] sParam = new System.Data.SqlClient.SqlParameter[9];
            int ID = 0;
            // An empty or non-numeric ID box, as after ResetControl, sends @id as 0.
            int.TryParse(this.txtID.Text, out ID);	       
            sParam[0] = new System.Data.SqlClient.SqlParameter("@id", System.Data.SqlDbType.Int);
            sParam[0].Value = ID;
            sParam[1] = new System.Data.SqlClient.SqlParameter("@FormId", System.Data.SqlDbType.Int);
            sParam[1].Value = FormId;
            sParam[2] = new System.Data.SqlClient.SqlParameter("@Ip", System.Data.SqlDbType.NVarChar);
            sParam[2].Value = txtIP.Text;
            sParam[3] = new System.Data.SqlClient.SqlParameter("@IPFrom", System.Data.SqlDbType.NVarChar);
            sParam[3].Value = txtIPFrom.Text;
            sParam[4] = new System.Data.SqlClient.SqlParameter("@IPTo", System.Data.SqlDbType.NVarChar);
            sParam[4].Value = txtIPTo.Text;
            sParam[5] = new System.Data.SqlClient.SqlParameter("@ValidFrom", System.Data.SqlDbType.DateTime2);
            // An empty date is sent as NULL to mean "no limit". Non-empty text that fails to parse
            // stops the save and names the field in the error label.
            if(!string.IsNullOrEmpty(txtValidFrom.Text)){
                DateTime validFrom;
                if (!DateTime.TryParse(txtValidFrom.Text, out validFrom)) {
                    // The error label shows the caption of the date field that failed to parse.
                    lblError.InnerText = lblValidFrom.InnerText;
                    return;
                }
                sParam[5].Value = validFrom;
            }else {
                sParam[5].Value = DBNull.Value;
            }
            sParam[6] = new System.Data.SqlClient.SqlParameter("@ValidTo", System.Data.SqlDbType.DateTime2);
            if (!string.IsNullOrEmpty(txtValidTo.Text)) {
                DateTime validTo;
                if (!DateTime.TryParse(txtValidTo.Text, out validTo)) {
                    lblError.InnerText = lblValidTo.InnerText;
                    return;
                }
                sParam[6].Value = validTo;
            } else {
                sParam[6].Value = DBNull.Value;
            }
            sParam[7] = new System.Data.SqlClient.SqlParameter("@Disabled", System.Data.SqlDbType.Bit);
            sParam[7].Value = chkDisabled.Checked;
            sParam[8] = new System.Data.SqlClient.SqlParameter("@UserId", System.Data.SqlDbType.Int);
            // The signed-in contact is sent as the user who made the change.
            sParam[8].Value = Identity.ContactId;

            try {
                DB.Execute("udsp_FORM_Base_FormIPRestriction_Update", sParam);
                // Fields are reset only on success. On failure they keep the typed values and the
                // exception message is shown.
                this.ResetControl();
                this.LoadGrid();
            } catch (Exception ex) {
                lblError.InnerText = ex.Message;
            }
        }

        protected void Delete_Click(object sender, EventArgs e) {
            // Nothing is deleted here; the confirmation panel's yes button does that.
            Question.Visible = true;
        }

        protected void YesDelete_Click(object sender, EventArgs e) {
            try {
                System.Data.SqlClient.SqlParameter[] sParam = new System.Data.SqlClient.SqlParameter[2];
                int ID = 0;
                // Uses the ID still in the text box, which the text box keeps across the
                // confirmation postback.
                int.TryParse(this.txtID.Text, out ID);	   
                sParam[0] = new System.Data.SqlClient.SqlParameter("@id", System.Data.SqlDbType.Int);
                sParam[0].Value = ID;
                sParam[1] = new System.Data.SqlClient.SqlParameter("@UserId", System.Data.SqlDbType.Int);
                sParam[1].Value = Identity.ContactId;
                DB.Execute("udsp_FORM_Base_FormIPRestriction_Delete", sParam);
            } catch {
                // Any failure shows the localized delete error. The reset and reload below still
                // run, so the error appears next to a cleared form.
                lblError.InnerHtml = this.CULabelling.getString("DeleteErrorMessage");
            }
            this.ResetControl();
            this.LoadGrid();
        }
        /// <summary>
        /// Returns the control to its new-entry state: Delete is disabled until a row is chosen
        /// again, and the confirmation is hidden.
        /// </summary>
        private void ResetControl() {
            this.txtID.Text = "";
            this.txtIP.Text = "";
            this.txtIPFrom.Text = "";
            this.txtIPTo.Text = "";
            this.txtValidFrom.Text = "";
            this.txtValidTo.Text = "";
            this.chkDisabled.Checked = false;
            this.butDelete.Enabled = false;
            this.Question.Visible = false;
        }
        private void LoadGrid() {
            // FormId is an int, so only a number is placed into the query. Rows with Hide = 1 are
            // not listed.
            string strSQL = string.Format("Select * from FORM_Base_FormIPRestriction Where fk_FORM_Base_Form_id = {0} and Hide = 0 ", FormId);
            DSTable = DB.GetDataset(strSQL);
            TableGrid.DataSource = DSTable;
            // Sets the key column used for the grid's DataKeys.
            TableGrid.DataKeyField = "FORM_Base_FormIPRestriction_id";
            TableGrid.DataBind();
        }

        protected void butNoDelete_Click(object sender, EventArgs e) {
            // Closes the confirmation without changing any data.
            Question.Visible = false;
        }
    }
}
