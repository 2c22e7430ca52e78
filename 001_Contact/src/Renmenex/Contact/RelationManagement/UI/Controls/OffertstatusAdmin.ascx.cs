/*
 * Maintains the per-language activity status names in CR_ACTIVITYSTATUS through a form, a grid and
 * a delete confirmation panel. Page_Load localizes the captions and fills the language drop-down
 * on the first request only. On every request it rebinds the grid for the language currently
 * selected. The grid's edit command copies a row into the form, which leaves that row's id in
 * txt_Nr. Save sends the form to the CR_SaveActivitystatus procedure, and the delete buttons open
 * the panel before a row is removed by id and language. Saving, cancelling and deleting all end in
 * clear, which empties the form and rebinds the grid.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;
using System.Data.SqlClient;
using System.Security.Cryptography;
using System.Text;
using Renmenex.ContentUpdate.UI;

namespace Renmenex.Contact.RelationManagement.UI.Controls
{
    public class OffertstatusAdmin : System.Web.UI.UserControl
    {
        protected DataSet DSLanguage;
        protected DataSet DSTable;

        protected Labelling LocRM;

        protected LinkButton deleteLinkButton;
        protected Label Label1;
        protected Renmenex.Labelling.Labelling CULabelling;
        protected String MaskLanguage;

        protected HtmlGenericControl TitleLabel;
        protected HtmlGenericControl lblNumber;
        protected Label txt_Nr;
        protected HtmlGenericControl lblstatusname;
        protected TextBox txt_statusname;
        protected HtmlGenericControl lbl_fk_language_id;
        protected DropDownList ddl_fk_language_id;
        protected Label lblError;
        protected Button butSave;
        protected Button butDelete;
        protected Button butClear;
        protected DataGrid TableGrid;
        protected Panel Question;
        protected HtmlGenericControl lblDeleteQuestion;
        protected ImageButton DeleteCloseImageButton;
        protected HtmlGenericControl P1;
        protected Button butYesDelete;
        protected Button butNoDelete;

        protected void Page_Load(object sender, EventArgs e)
        {
            // "0" stays the language when the identity lookup throws, so both labelling objects
            // can still be built.
            MaskLanguage = "0";

            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
            }
            catch { }
            // LocRM is read only for the delete error message; CULabelling supplies every other
            // caption.
            LocRM = new Labelling(MaskLanguage);
            CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));

            // The language list is bound once; on postbacks the drop-down keeps its items and
            // selection through view state, and LoadGrid and Save read that selection.
            if (!Page.IsPostBack)
            {
                DSLanguage = DB.GetDataset("Select language_id , name From Language Where active = 1");
                ddl_fk_language_id.DataSource = DSLanguage;
                ddl_fk_language_id.DataTextField = "name";
                ddl_fk_language_id.DataValueField = "language_id";
                ddl_fk_language_id.DataBind();
            }
            // Header texts are set by column position, so columns 2 and 3 must remain the name and
            // language columns of the grid.
            TableGrid.Columns[2].HeaderText = CULabelling.getString("NotationLabel");
            TableGrid.Columns[3].HeaderText = CULabelling.getString("LanguageLabel");

            TitleLabel.InnerText = CULabelling.getString("ActivityStatusTabLabel");
            lblDeleteQuestion.InnerHtml = CULabelling.getString("DeleteQuestionMessage");
            lblNumber.InnerText = CULabelling.getString("NumberLabel");
            lblstatusname.InnerText = CULabelling.getString("NotationLabel");
            lbl_fk_language_id.InnerText = CULabelling.getString("LanguageLabel");

            butSave.Text = CULabelling.getString("SaveButton");
            butDelete.Text = CULabelling.getString("DeleteButton");
            butClear.Text = CULabelling.getString("CancelButton");

            // Page_Load runs before the button click handlers, so this binding shows the data as
            // it was before a save or delete; those handlers rebind through clear.
            LoadGrid();

        }


        /// <summary>
        ///		EditCommand-event handler for the Datagrid.   
        /// </summary>
        private void TableGrid_EditCommand(object source, DataGridCommandEventArgs e)
        {
            FillGUIFields(e.Item);
        }


        /// <summary>
        ///		Fills the GUI fields.
        /// </summary>
        private void FillGUIFields(DataGridItem dataRow)
        {
            // Cells are read by position and must match the grid column layout: 0 language id, 1
            // id, 2 name, 3 language name.
            txt_Nr.Text = dataRow.Cells[1].Text;
            txt_statusname.Text = dataRow.Cells[2].Text;
            // The old selection is cleared first because a DropDownList may not hold two selected
            // items. The row's language id must be among the active languages listed, or
            // FindByValue finds no item.
            ddl_fk_language_id.SelectedIndex = -1;
            ddl_fk_language_id.Items.FindByValue(dataRow.Cells[0].Text).Selected = true;
        }


        /// <summary>
        ///		OnInit-event handler for the control.  
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            InitializeComponent();
            base.OnInit(e);
        }

        private void InitializeComponent()
        {
            this.TableGrid.EditCommand += new DataGridCommandEventHandler(this.TableGrid_EditCommand);
        }


        private void LoadGrid()
        {
            int languageId;
            // A missing or non-numeric selection leaves languageId at 0. With "2" selected, only
            // statuses whose fk_language_id is 2 are listed.
            int.TryParse(ddl_fk_language_id.SelectedValue, out languageId);
            string qryPage = "SELECT CR_ACTIVITYSTATUS.fk_language_id, CR_ACTIVITYSTATUS.activitystatus_id, CR_ACTIVITYSTATUS.statusname, LANGUAGE.name FROM CR_ACTIVITYSTATUS INNER JOIN LANGUAGE ON CR_ACTIVITYSTATUS.fk_language_id = LANGUAGE.language_id where CR_ACTIVITYSTATUS.fk_language_id = " + languageId;

            DSTable = DB.GetDataset(qryPage);
            TableGrid.DataSource = DSTable;
            TableGrid.DataKeyField = "activitystatus_id";
            TableGrid.DataBind();
            TableGrid.Visible = true;

        }

        private void deleteLinkButton_Click(object sender, EventArgs e)
        {            Question.Visible = false;
}

        protected void Save_Click(object sender, EventArgs e)
        {
            //Parameter array for SP execution
            SqlParameter[] param = new SqlParameter[3];


            // An empty txt_Nr means no row was picked for editing, so a new id is made; otherwise
            // the picked row's id is reused. Label text set in code survives postbacks in view
            // state.
            string myActivitystatus_ID = txt_Nr.Text;

            if (myActivitystatus_ID == "")
            {
                // The new id is one above the highest id stored in any language, so ids 1, 2 and 5
                // give 6. An empty result text, as when max over an empty table is NULL, falls
                // back to 1.
                myActivitystatus_ID = DB.GetScalar("Select max(activitystatus_id)+1 From CR_ACTIVITYSTATUS ").ToString();
                if (myActivitystatus_ID == "")
                {
                    myActivitystatus_ID = "1";
                }
            }

            //Parameter werden durchnumerriert
            param[0] = new SqlParameter("@activitystatus_id", SqlDbType.Int);
            param[0].Value = myActivitystatus_ID;

            param[1] = new SqlParameter("@fk_language_id", SqlDbType.Int);
            param[1].Value = ddl_fk_language_id.SelectedValue;

            param[2] = new SqlParameter("@statusname", SqlDbType.VarChar, 50);
            param[2].Value = txt_statusname.Text;

            //Storedprocedure mit parameter array ausführen
            DB.ExecuteNonQuerySP("CR_SaveActivitystatus", param);

            // clear rebinds the grid, so the saved status shows up in the list.
            clear();

        }

        protected void Delete_Click(object sender, EventArgs e)
        {
            // This only shows the confirmation panel; nothing is deleted until butYesDelete is
            // clicked.
            Question.Visible = true;
        }

        protected void Clear_Click(object sender, EventArgs e)
        {
            clear();

        }

        private void clear()
        {
            txt_Nr.Text = "";
            txt_statusname.Text = "";
            LoadGrid();
        }

        protected void YesDelete_Click(object sender, EventArgs e)
        {
            try
            {
                // The row is matched on both the id in txt_Nr and the selected language. With no
                // row picked, txt_Nr is empty, Convert.ToInt32 throws, and the catch shows the
                // error text.
                DB.Execute("DELETE FROM CR_ACTIVITYSTATUS WHERE activitystatus_id = " + Convert.ToInt32(txt_Nr.Text) + " AND fk_language_id=" + Convert.ToInt32(ddl_fk_language_id.SelectedValue));
            }
            catch
            {
                lblError.Text = LocRM.GetString("messageError");
            }
            // The panel closes and the form is emptied whether or not the delete succeeded.
            Question.Visible = false;
            clear();
            LoadGrid();

        }
        protected void butNoDelete_Click(object sender, EventArgs e)
        {
            Question.Visible = false;
        }
    }
}
