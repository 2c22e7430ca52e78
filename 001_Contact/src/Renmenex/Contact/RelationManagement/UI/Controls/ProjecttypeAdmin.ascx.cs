/*
 * Maintains project types, each tied to a business unit, in CR_PROJECTTYPE through a form, a grid
 * and a delete confirmation panel. Page_Load localizes the captions and fills the business unit
 * drop-down from CR_BUSINESSUNIT on the first request only. On every request it rebinds the grid
 * with all project types joined to their unit names. The grid's edit command copies a row into the
 * form and leaves its id in txt_Nr. Save passes the form to the CR_SaveProjecttype procedure, and
 * the delete buttons open the panel before the row is removed by id and unit. Saving, cancelling
 * and deleting end in clear, which empties the form, drops the unit selection and rebinds the
 * grid.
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
using Renmenex.ContentUpdate.UI;

namespace Renmenex.Contact.RelationManagement.UI.Controls
{
    public class ProjecttypeAdmin : System.Web.UI.UserControl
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
        protected HtmlGenericControl lblprojecttype;
        protected TextBox txt_type;
        protected HtmlGenericControl lblbusinessunit;
        protected DropDownList ddl_business_unit_id;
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
            // "0" stays the language when the identity lookup throws, so CULabelling can still be
            // built.
            MaskLanguage = "0";

            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
            }
            catch { }

            CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));

            // Units are bound once; later postbacks keep the items and the selection in view
            // state.
            if (!Page.IsPostBack)
            {
                fillBusinessDDL();
            }
            // Only column 2 gets a localized header, so it must remain the project type name
            // column.
            TableGrid.Columns[2].HeaderText = CULabelling.getString("NotationLabel");

            TitleLabel.InnerText = CULabelling.getString("ProjectTypeTabLabel");
            lblNumber.InnerText = CULabelling.getString("NumberLabel");
            lblDeleteQuestion.InnerHtml = CULabelling.getString("DeleteQuestionMessage");
            lblprojecttype.InnerText = CULabelling.getString("NotationLabel");
            // This caption is fixed text and is not taken from the labelling.
            lblbusinessunit.InnerText = "Businessunit";

            butSave.Text = CULabelling.getString("SaveButton");
            butDelete.Text = CULabelling.getString("DeleteButton");
            butClear.Text = CULabelling.getString("CancelButton");
            DeleteCloseImageButton.AlternateText = CULabelling.getString("CloseButton");
            // This runs before the click handlers, which rebind through clear after they change
            // data.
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
        ///		Fill businessunit DropDown
        /// </summary>
        private void fillBusinessDDL()
        {
            // DSLanguage here holds the business unit rows, not languages.
            DSLanguage = DB.GetDataset("Select businessunit_id, unitname from CR_BUSINESSUNIT");
            ddl_business_unit_id.DataSource = DSLanguage;
            ddl_business_unit_id.DataTextField = "unitname";
            ddl_business_unit_id.DataValueField = "businessunit_id";
            ddl_business_unit_id.DataBind();
        }


        /// <summary>
        ///		Fills the GUI fields.
        /// </summary>
        private void FillGUIFields(DataGridItem dataRow)
        {
            // Cell positions follow the query in LoadGrid: 0 id, 1 name, 2 unit id, 3 unit name.
            // The drop-down value is the unit id, so cell 2 is looked up.
            txt_Nr.Text = dataRow.Cells[0].Text;
            txt_type.Text = dataRow.Cells[1].Text;
            // The old selection is cleared first because a DropDownList may not hold two selected
            // items. The row's unit id must exist in the list, or FindByValue finds no item.
            ddl_business_unit_id.SelectedIndex = -1;
            ddl_business_unit_id.Items.FindByValue(dataRow.Cells[2].Text).Selected = true;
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
            // No filter on the selected unit is applied. The inner join leaves out any project
            // type whose businessunit_id has no row in CR_BUSINESSUNIT.
            string qryPage = "Select projecttype_id, projecttype, dbo.CR_PROJECTTYPE.businessunit_id, unitname from dbo.CR_PROJECTTYPE inner join dbo.CR_BUSINESSUNIT on (dbo.CR_PROJECTTYPE.businessunit_id=dbo.CR_BUSINESSUNIT.businessunit_id)";
            DSTable = DB.GetDataset(qryPage);
            TableGrid.DataSource = DSTable;
            TableGrid.DataKeyField = "projecttype_id";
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


            // An empty txt_Nr means no row was picked, so a new id is made; otherwise the picked
            // row is updated under its own id.
            string myProjecttype_ID = txt_Nr.Text;

            if (myProjecttype_ID == "")
            {
                // The new id is one above the highest stored id, so ids 3, 4 and 9 give 10. An
                // empty result text, as on an empty table, falls back to 1.
                myProjecttype_ID = DB.GetScalar("Select max(projecttype_id)+1 From CR_PROJECTTYPE ").ToString();
                if (myProjecttype_ID == "")
                {
                    myProjecttype_ID = "1";
                }
            }

            //Parameter werden durchnumerriert
            param[0] = new SqlParameter("@projecttype_id", SqlDbType.Int);
            param[0].Value = myProjecttype_ID;

            param[1] = new SqlParameter("@businessunit_id", SqlDbType.Int);
            // After clear resets the selection, a DropDownList with items reports its first item
            // here.
            param[1].Value = ddl_business_unit_id.SelectedValue;

            param[2] = new SqlParameter("@projecttype", SqlDbType.VarChar, 50);
            param[2].Value = txt_type.Text;

            //Storedprocedure mit parameter array ausführen
            DB.ExecuteNonQuerySP("CR_SaveProjecttype", param);

            // clear rebinds the grid, so the saved type appears in the list.
            clear();

        }

        protected void Delete_Click(object sender, EventArgs e)
        {
            // This only opens the confirmation panel; butYesDelete performs the delete.
            Question.Visible = true;
        }

        protected void Clear_Click(object sender, EventArgs e)
        {
            clear();

        }

        private void clear()
        {
            txt_Nr.Text = "";
            txt_type.Text = "";
            // Unlike the status form, the unit selection is reset as well.
            ddl_business_unit_id.SelectedIndex = -1;
            LoadGrid();
        }

        protected void YesDelete_Click(object sender, EventArgs e)
        {
            try
            {
                // The row must match both the id and the selected unit. An empty txt_Nr makes
                // Convert.ToInt32 throw, and the catch shows the localized DeleteErrorMessage.
                DB.Execute("DELETE FROM CR_PROJECTTYPE WHERE projectType_id = " + Convert.ToInt32(txt_Nr.Text) + " AND businessunit_id=" + Convert.ToInt32(ddl_business_unit_id.SelectedValue));
            }
            catch
            {
                lblError.Text = CULabelling.getString("DeleteErrorMessage");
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
