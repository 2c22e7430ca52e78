/*
 * Edits category rows per language on two tabs, one for newsletter and one for autoresponder
 * categories. Page_Load fills three arrays (captions, links, table names), indexed by the Tab
 * query value, and binds the language and flag dropdowns on the first request only. It relabels
 * the controls and reloads the grid on every request. Editing a grid row copies it into the form
 * and reads the three display flags from the database. Save writes the row through one stored
 * procedure and the flags through another, delete goes through a confirmation panel, and both
 * reload the grid afterwards.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;

using Microsoft.ApplicationBlocks.Data;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;


namespace Renmenex.Contact.UI.Address
{
    /// <summary>
    /// Administration page for the newsletter and autoresponder categories per language
    /// </summary>
    public partial class CategoriesAdmin : System.Web.UI.Page
    {
        #region fields

        protected Labelling LocRM;

        protected System.Data.DataSet DSLanguage;
        protected System.Data.DataSet DSTable;

        /// <summary>
        /// The three arrays are parallel: index 0 is the newsletter tab and index 1 the
        /// autoresponder tab, chosen by selectedTab.
        /// </summary>
        string[] tabLink = new string[2];
        string[] tabCaption = new string[2];
        string[] tables = new string[2];

        private int selectedTab;

        /// <summary>
        /// Column names read from NL_CATEGORIES rows in FillGUIFields.
        /// </summary>
        public const string showStatus = "showstatus";
        public const string showExpiration = "showexpiration";
        public const string showRights = "showrights";
        /// <summary>
        /// Stored procedure that saves the three display flags separately from the main category
        /// row.
        /// </summary>
        public const string spSaveDimensionFields = "NL_CategoriesSave_ShowStatus_Expiration_Rights";

        protected Renmenex.Labelling.Labelling CULabelling;
        protected string MaskLanguage;

        #endregion

        #region control event handling

        protected void Page_Load(object sender, System.EventArgs e)
        {
            MaskLanguage = "0";
            try
            {
                MaskLanguage = Identity.UILanguageId.ToString();
            }
            catch { }

            LocRM = new Labelling(MaskLanguage);
            CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));
            selectedTab = 0;
            // Hidden by default on every request; only Delete_Click shows it, for that response.
            Question.Visible = false;

            tabCaption[0] = CULabelling.getString("NLCategorieLabel");
            tabLink[0] = Page.Request.FilePath + "?Tab=0";
            tables[0] = "NLCategories";

            tabCaption[1] = CULabelling.getString("AutoResponderCategorieLabel");
            tabLink[1] = Page.Request.FilePath + "?Tab=1";
            tables[1] = "AutoresponderCategories";

            if ((Request.QueryString["Tab"] != null) && (Request.QueryString["Tab"] != ""))
            {
                // Tab must be 0 or 1 to index the arrays; a non-numeric value makes
                // Convert.ToInt32 throw, and any other number makes the table lookup in LoadGrid
                // throw.
                selectedTab = Convert.ToInt32(Request.QueryString["Tab"]);
            }

            TabBar1.TabCaption = tabCaption;
            TabBar1.TabLinks = tabLink;
            TabBar1.SelectedTab = selectedTab;

            // Dropdown items are added only on the first request; on postbacks ViewState keeps the
            // items and selections, which LoadGrid and the save and delete handlers read.
            if (!Page.IsPostBack)
            {
                
                DSLanguage = DB.GetDataset("Select language_id , name From Language Where active = 1");

                ddl_fk_language_id.DataSource = DSLanguage;
                ddl_fk_language_id.DataTextField = "name";
                ddl_fk_language_id.DataValueField = "language_id";
                ddl_fk_language_id.DataBind();
                // Stays disabled until FillGUIFields loads a row into the form.
                butDelete.Enabled = false;


                // The values "0" and "1" must match the status cell text in the grid, because
                // FillGUIFields selects the item with FindByValue.
                ddl_status.Items.Insert(0, new ListItem("inaktiv", "0"));
                ddl_status.Items.Insert(1, new ListItem("aktiv", "1"));

                ddl_ShowStatus.Items.Insert(0, new ListItem(CULabelling.getString("InactiveLabel"), "0"));
                ddl_ShowStatus.Items.Insert(1, new ListItem(CULabelling.getString("ActiveLabel"), "1"));

                ddl_ShowExpiration.Items.Insert(0, new ListItem(CULabelling.getString("InactiveLabel"), "0"));
                ddl_ShowExpiration.Items.Insert(1, new ListItem(CULabelling.getString("ActiveLabel"), "1"));

                ddl_ShowRights.Items.Insert(0, new ListItem(CULabelling.getString("InactiveLabel"), "0"));
                ddl_ShowRights.Items.Insert(1, new ListItem(CULabelling.getString("ActiveLabel"), "1"));

            }

            liEditText.Visible = ContentUpdate.UtilCommon.IsSettingTrue("CategoryTextEditable");
            TitleLabel.InnerText = CULabelling.getString("DimensionsLabel");
            TitlePartLabel.InnerText = CULabelling.getString("DimensionsLabel");
            lblNumber.InnerText = CULabelling.getString("NumberLabel"); ;
            lblNotation.InnerText = CULabelling.getString("NotationLabel");
            lblLanguage.InnerText = CULabelling.getString("LanguageLabel");
            lblStatus.InnerText = CULabelling.getString("StatusLabel");
            lblShowStatus.InnerText = CULabelling.getString("ShowStatusLabel");
            lblShowExpiration.InnerText = CULabelling.getString("ShowExpirationLabel");
            lblShowRights.InnerText = CULabelling.getString("ShowRightsLabel");
            lblEditText.InnerText = CULabelling.getString("EditTextLabel");
            lblDeleteQuestion.InnerHtml = CULabelling.getString("DeleteQuestionMessage");
            DeleteTitleLabel.InnerText = CULabelling.getString("DeleteButton");
            butDelete.Text = CULabelling.getString("DeleteButton");
            butClear.Text = CULabelling.getString("ClearButton");
            butSave.Text = CULabelling.getString("SaveButton");
            butNoDelete.Text = CULabelling.getString("NoButton");
            butYesDelete.Text = CULabelling.getString("YesButton");
            DeleteCloseImageButton.AlternateText = CULabelling.getString("CloseButton");

            // Header indices assume the column order number, name, status, edit text, then an
            // unlabelled column; FillGUIFields reads cells 0 to 3 in the same order.
            TableGrid.Columns[0].HeaderText = CULabelling.getString("NumberLabel");
            TableGrid.Columns[1].HeaderText = CULabelling.getString("NameLabel");
            TableGrid.Columns[2].HeaderText = CULabelling.getString("StatusLabel");
            TableGrid.Columns[3].HeaderText = CULabelling.getString("EditTextLabel");
            TableGrid.Columns[4].HeaderText = "";

            

            // Runs on every request, before any click handler; handlers that change data call
            // LoadGrid again so that the grid shows the change.
            LoadGrid();
           }

        #endregion

        #region Web Form Designer generated code
        protected override void OnInit(EventArgs e)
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
            this.TableGrid.EditCommand += new DataGridCommandEventHandler(TableGrid_EditCommand);
        }
        #endregion

        private void TableGrid_EditCommand(object source, DataGridCommandEventArgs e)
        {
            FillGUIFields(e.Item);
        }

        protected void Clear_Click(object sender, System.EventArgs e)
        {
            // A redirect to the same URL makes a fresh GET, so IsPostBack is false, the form
            // resets and the Tab value is kept.
            Response.Redirect(Request.Url.AbsoluteUri);
        }

        protected void ddl_fk_language_id_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // By now Page_Load has rebound the grid for the newly chosen language, so the typed
            // number is looked up among that language's rows.
            if (txt_Nr.Text != "")
            {
                for (int i = 0; i < TableGrid.Items.Count; i++)
                {
                    // DataKeys hold the ID column (set in LoadGrid); if several rows match, the
                    // last one fills the form.
                    if (TableGrid.DataKeys[i].ToString() == txt_Nr.Text)
                    {          
                        FillGUIFields(TableGrid.Items[i]);
                    }
                }
            }
                LoadGrid();
                TabBar1.SelectedTab = 0;    
        }

        private void FillGUIFields(DataGridItem dataRow)
        {
            txt_Nr.Text = dataRow.Cells[0].Text;
            // DataGrid renders empty cells as "&nbsp;"; replacing it stops that entity being saved
            // as the name.
            txt_name.Text = dataRow.Cells[1].Text.Replace("&nbsp;", " ");
            // Clears the current selection first, because a DropDownList throws when more than one
            // item is selected.
            ddl_status.SelectedIndex = -1;
            // The status cell text must be "0" or "1" for FindByValue to find an item.
            ddl_status.Items.FindByValue(dataRow.Cells[2].Text).Selected = true;

            // The box is checked when the cell reads "1" or "true" in any case, the two forms a
            // bit column can take in the grid.
            chkEditText.Checked = dataRow.Cells[3].Text.Equals("1") || dataRow.Cells[3].Text.Equals("true", StringComparison.OrdinalIgnoreCase) ? true : false;

            butDelete.Enabled = true;

            List<SqlParameter> para = new List<SqlParameter>();

            para.Add(new SqlParameter("@CategoriesID", dataRow.Cells[0].Text));
            // The lookup uses the language chosen in the dropdown.
            para.Add(new SqlParameter("@LanguageID", ddl_fk_language_id.SelectedItem.Value));

            // The display flags come from the database rather than the grid, for the row's id and
            // the currently selected language.
            DataSet test = DB.GetDataset("Select * From NL_CATEGORIES Where categories_id = @CategoriesID And fk_language_id = @LanguageID", para.ToArray());

            // When no row is found, the three flag dropdowns keep their previous selection.
            if (test != null && test.Tables.Count > 0 && test.Tables[0].Rows.Count > 0)
            {
                DataTable dt = test.Tables[0];

                ddl_ShowStatus.SelectedIndex = -1;
                // Null or empty maps to "0", and only a case-insensitive "true" maps to "1".
                // dt.Rows[0] is only read when the query returns a row.
                ddl_ShowStatus.Items.FindByValue(string.IsNullOrEmpty(dt.Rows[0][showStatus].ToString()) ? "0"
                        : dt.Rows[0][showStatus].ToString().Equals("true", StringComparison.OrdinalIgnoreCase) ? "1" : "0" ).Selected = true;

                ddl_ShowExpiration.SelectedIndex = -1;
                ddl_ShowExpiration.Items.FindByValue(string.IsNullOrEmpty(dt.Rows[0][showExpiration].ToString()) ? "0"
                        : dt.Rows[0][showExpiration].ToString().Equals("true", StringComparison.OrdinalIgnoreCase) ? "1" : "0").Selected = true;
                
                ddl_ShowRights.SelectedIndex = -1;
                ddl_ShowRights.Items.FindByValue(string.IsNullOrEmpty(dt.Rows[0][showRights].ToString()) ? "0"
                        : dt.Rows[0][showRights].ToString().Equals("true", StringComparison.OrdinalIgnoreCase) ? "1" : "0").Selected = true;

            }

        }

        protected void Save_Click(object sender, System.EventArgs e)
        {

            string id;
            SqlParameter[] para = new SqlParameter[6];
            
            // An empty number means a new record, so an id is derived.
            id = txt_Nr.Text;

            if (id == "")
            {
                // Next id is the highest Categories_ID for the chosen language plus one; for
                // example, a maximum of 7 gives "8".
                id = DB.GetScalar("Select max(Categories_ID)+1 From NL_Categories Where fk_language_id = " + Convert.ToInt32(ddl_fk_language_id.SelectedItem.Value)).ToString();
                // An empty result is taken to mean no rows for that language yet, so numbering
                // starts at 1.
                if (id == "")
                {
                    id = "1";
                }
            }

            para[0] = new SqlParameter("@caption", SqlDbType.VarChar, 50);
            // @caption receives the table name for the selected tab, not a display caption;
            // selectedTab was set by Page_Load earlier in the same request.
            para[0].Value = tables[selectedTab];

            para[1] = new SqlParameter("@id", SqlDbType.Int);
            para[1].Value = id;

            para[2] = new SqlParameter("@name", SqlDbType.VarChar, 50);
            para[2].Value = txt_name.Text;

            para[3] = new SqlParameter("@status", SqlDbType.Int);
            para[3].Value = ddl_status.SelectedItem.Value;

            para[4] = new SqlParameter("@fk_language_id", SqlDbType.Int);
            para[4].Value = ddl_fk_language_id.SelectedItem.Value;

            para[5] = new SqlParameter("@edittext", SqlDbType.Bit);
            para[5].Value = chkEditText.Checked;

            // The main row is saved first; the flags are then written with the same id and
            // language.
            DB.Execute("NL_CategoriesAdminSave", para);

            try
            {               
                SqlParameter[] para2 = new SqlParameter[5];

                para2[0] = new SqlParameter("@id", SqlDbType.Int);
                para2[0].Value = id;

                para2[1] = new SqlParameter("@fk_language_id", SqlDbType.Int);
                para2[1].Value = ddl_fk_language_id.SelectedItem.Value;

                para2[2] = new SqlParameter("@ShowStatus", SqlDbType.Bit);
                // The dropdown values "0" and "1" are parsed to ints for the bit parameters.
                para2[2].Value = int.Parse(ddl_ShowStatus.SelectedItem.Value);
                    
                para2[3] = new SqlParameter("@ShowExpiration", SqlDbType.Bit);
                para2[3].Value = int.Parse(ddl_ShowExpiration.SelectedItem.Value);
                   
                para2[4] = new SqlParameter("@ShowRights", SqlDbType.Bit);
                para2[4].Value = int.Parse(ddl_ShowRights.SelectedItem.Value);
                    
                DB.ExecuteNonQuerySP(spSaveDimensionFields, para2);
                
            }
            catch (Exception ex)
            {
                throw ex;
            }

            // Rebinds so that the saved row appears in the grid.
            LoadGrid();

        }

        protected void Delete_Click(object sender, System.EventArgs e)
        { 
            // Only shows the confirmation; YesDelete_Click does the delete.
            Question.Visible = true;                                     
        }

        protected void YesDelete_Click(object sender, System.EventArgs e)
        {

            try
            {
                // Deletes only the row for the selected language. An empty or non-numeric number
                // makes Convert.ToInt32 throw, which the catch turns into DeleteErrorMessage.
                DB.Execute("Delete NL_Categories Where fk_language_id =" + Convert.ToInt32(ddl_fk_language_id.SelectedItem.Value) + " AND Categories_id = " + Convert.ToInt32(txt_Nr.Text));
            }
            catch
            {
                lblError.InnerHtml = CULabelling.getString("DeleteErrorMessage");
            }

            // The form is cleared even when the delete failed.
            txt_Nr.Text = "";
            txt_name.Text = "";

            butDelete.Enabled = false;
            LoadGrid();
        }


        private void LoadGrid()
        {
           // Builds command text such as "NL_CategoriesAdminList NLCategories,2" for tab 0 and
           // language 2.
           string selectedTable = "NL_CategoriesAdminList " +  tables[selectedTab] + "," + Convert.ToInt32(ddl_fk_language_id.SelectedItem.Value);
    
           DSTable = DB.GetDataset(selectedTable);
           TableGrid.DataSource = DSTable;
           // ID becomes the DataKeys value that the language-change handler compares with the
           // typed number.
           TableGrid.DataKeyField = "ID";
           TableGrid.DataBind();
        }

        protected void butNoDelete_Click(object sender, System.EventArgs e)
        {
            Question.Visible = false;
        }

    }
}
