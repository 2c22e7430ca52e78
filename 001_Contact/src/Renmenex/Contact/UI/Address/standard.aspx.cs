/*
 * Administers fourteen lookup lists, one per tab, each kept per language, through a single ASP.NET
 * page. Page_Load builds three parallel arrays indexed by tab number (caption, link and table
 * name) and reads the current tab from the "Tab" query parameter. On the first request it binds
 * the language and status lists, and on every request it sets the labels and reloads the grid.
 * Choosing a grid row copies it into the edit fields. Save and the confirmed delete then use
 * selectedTab's table name together with the chosen language, so each handler relies on Page_Load
 * having run first in the same request.
 */
namespace Renmenex.Contact.UI.Address
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Web.UI.WebControls;

    public class standard : System.Web.UI.Page
    {

        /// <summary>
        /// Active languages bound to the language dropdown; filled only on the first request, since
        /// view state keeps the list afterwards.
        /// </summary>
        protected System.Data.DataSet DSLanguage;
        /// <summary>
        /// Result of the latest LoadGrid call, bound to TableGrid with "ID" as its key column.
        /// </summary>
        protected System.Data.DataSet DSTable;

        private string[] tabLink = new string[14];
        private string[] tabCaption = new string[14];
        private string[] tables = new string[14];
        /// <summary>
        /// Set anew on each request from the query string in Page_Load, which runs before the click
        /// handlers that index tables with it.
        /// </summary>
        private int selectedTab;

        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// UI language id as text, used to pick the label language.
        /// </summary>
        protected string MaskLanguage;
        protected System.Web.UI.HtmlControls.HtmlHead Head1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected Renmenex.Contact.UI.Address.controls.TabBar TabBar1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl TitlePartLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lblNumber;
        protected System.Web.UI.WebControls.TextBox txt_Nr;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lblNotation;
        protected System.Web.UI.WebControls.TextBox txt_name;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lblLanguage;
        protected System.Web.UI.WebControls.DropDownList ddl_fk_language_id;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lblStatus;
        protected System.Web.UI.WebControls.DropDownList ddl_status;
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

        protected void Page_Load(object sender, System.EventArgs e)
        {
            // Cleared on every request, so an error message shows only in the response of the
            // request that set it.
            lblError.InnerHtml = "";

            // The default is set before the try so that a failing identity lookup still leaves a
            // parseable "0" for Convert.ToInt32 below.
            MaskLanguage = "0";
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
            }
            catch
            { } ;

            CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));

            selectedTab = 0;
            // The confirmation panel is hidden on every request; only Delete_Click turns it on for
            // a single response.
            Question.Visible = false;

            //Labels und Links für TabBar1
            tabCaption[0] = CULabelling.getString("JobLabel");
            tabLink[0] = this.Page.Request.FilePath + "?Tab=0";


            tables[0] = "Job";

            tabCaption[1] = CULabelling.getString("TitleLabel");
            tabLink[1] = this.Page.Request.FilePath + "?Tab=1";

            tables[1] = "Title";

            tabCaption[2] = CULabelling.getString("BranchLabel");
            tabLink[2] = this.Page.Request.FilePath + "?Tab=2";

            tables[2] = "Branch";

            tabCaption[3] = CULabelling.getString("InvestorTypeLabel");
            tabLink[3] = this.Page.Request.FilePath + "?Tab=3";
            
            tables[3] = "InvestorType";


            tabCaption[4] = CULabelling.getString("PositionIDLabel");
            tabLink[4] = this.Page.Request.FilePath + "?Tab=4";


            tables[4] = "Position";

            tabCaption[5] = CULabelling.getString("DepartmentLabel");
            tabLink[5] = this.Page.Request.FilePath + "?Tab=5";


            tables[5] = "Departement";

            tabCaption[6] = CULabelling.getString("SexLabel");
            tabLink[6] = this.Page.Request.FilePath + "?Tab=6";


            tables[6] = "Sex";

            tabCaption[7] = CULabelling.getString("MaritalStatusLabel");
            tabLink[7] = this.Page.Request.FilePath + "?Tab=7";


            tables[7] = "Maritalstatus";

            tabCaption[8] = CULabelling.getString("RegionLabel");
            tabLink[8] = this.Page.Request.FilePath + "?Tab=8";


            tables[8] = "Region";

            tabCaption[9] = CULabelling.getString("DistrictLabel");
            tabLink[9] = this.Page.Request.FilePath + "?Tab=9";


            tables[9] = "District";
            // Tabs 10 to 13 share the AppendixLabel caption with a suffix 1 to 4 and map to
            // Supplement1 to Supplement4, which Save and delete address through one shared
            // supplement_id column.
            tabCaption[10] = CULabelling.getString("AppendixLabel") + " 1";
            tabLink[10] = this.Page.Request.FilePath + "?Tab=10";

            tables[10] = "Supplement1";

            tabCaption[11] = CULabelling.getString("AppendixLabel") + " 2";
            tabLink[11] = this.Page.Request.FilePath + "?Tab=11";

            tables[11] = "Supplement2";

            tabCaption[12] = CULabelling.getString("AppendixLabel") + " 3";
            tabLink[12] = this.Page.Request.FilePath + "?Tab=12";

            tables[12] = "Supplement3";

            tabCaption[13] = CULabelling.getString("AppendixLabel") + " 4";
            tabLink[13] = this.Page.Request.FilePath + "?Tab=13";

            tables[13] = "Supplement4";

            //Ausgewählte Tab
            if ((Request.QueryString["Tab"]) != null && (Request.QueryString["Tab"]) != "") 
                selectedTab = Convert.ToInt32(Request.QueryString["Tab"]);

            // A missing or empty "Tab" keeps tab 0; otherwise the value must be an integer from 0
            // to 13 to index the three arrays.
            TabBar1.TabCaption = tabCaption;
            TabBar1.TabLinks = tabLink;
            TabBar1.SelectedTab = selectedTab;

            // Binding happens only on the first request, because rebinding on a postback would
            // reset the language the user picked.
            if (!Page.IsPostBack)
            {
                //DropDownList fk_language_id
                DSLanguage = DB.GetDataset("Select language_id , name From Language Where active = 1");
                ddl_fk_language_id.DataSource = DSLanguage;
                ddl_fk_language_id.DataTextField = "name";
                ddl_fk_language_id.DataValueField = "language_id";
                ddl_fk_language_id.DataBind();

                //Delete-Button
                butDelete.Enabled = false;

                // The values "0" and "1" must match the status text in grid column 3, since
                // FillGUIFields selects by that text; Delete stays disabled until a row is loaded.
                ddl_status.Items.Insert(0, new ListItem("inaktiv", "0"));
                ddl_status.Items.Insert(1, new ListItem("aktiv", "1"));

            }

            //Labels
            TitleLabel.InnerText = CULabelling.getString("DropDownFieldsLabel");
            TitlePartLabel.InnerText = CULabelling.getString("DropDownFieldsLabel");
            lblNumber.InnerText = CULabelling.getString("NumberLabel");
            lblNotation.InnerText = CULabelling.getString("NotationLabel");
            lblLanguage.InnerText = CULabelling.getString("LanguageLabel");
            lblStatus.InnerText = CULabelling.getString("StatusLabel");
            lblDeleteQuestion.InnerHtml = CULabelling.getString("DeleteQuestionMessage");
            //Buttons
            butDelete.Text = CULabelling.getString("DeleteButton");
            butClear.Text = CULabelling.getString("ClearButton");
            butSave.Text = CULabelling.getString("SaveButton");
            butNoDelete.Text = CULabelling.getString("NoButton");
            butYesDelete.Text = CULabelling.getString("YesButton");

            //Columns
            TableGrid.Columns[0].HeaderText = "";
            // These column indexes are the same cells FillGUIFields reads: 1 number, 2 name, 3
            // status.
            TableGrid.Columns[1].HeaderText = CULabelling.getString("NumberLabel");
            TableGrid.Columns[2].HeaderText = CULabelling.getString("NameLabel");
            TableGrid.Columns[3].HeaderText = CULabelling.getString("StatusLabel");

            // The grid loads on every request, before any click handler; handlers that change data
            // call LoadGrid again so the response shows the new state.
            LoadGrid();

        }

        #region Initialisierung des ASPX-Designers
        /// <summary>
        /// Wires the grid's EditCommand handler before base.OnInit runs.
        /// </summary>
        override protected void OnInit(EventArgs e)
        {
            //
            // CODEGEN: Dieser Aufruf ist für den ASP.NET Web Form-Designer erforderlich.
            //
            InitializeComponent();
            base.OnInit(e);
        }

        /// <summary>
        ///		Erforderliche Methode für die Designerunterstützung. 
        ///		Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            TableGrid.EditCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(TableGrid_EditCommand);

        }
        #endregion
        /// <summary>
        /// The edit command does not switch the grid into edit mode; it only copies the clicked row
        /// into the fields below.
        /// </summary>
        private void TableGrid_EditCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
        {
            //Editfelder mit Dategridwerten gefüllen
            FillGUIFields(e.Item);
        }

        /// <summary>
        /// With the number emptied, the next Save assigns a fresh number instead of overwriting a
        /// row; the dropdowns and the Delete button are left as they are.
        /// </summary>
        protected void Clear_Click(object sender, System.EventArgs e)
        {
            txt_Nr.Text = "";
            txt_name.Text = "";
        }

        protected void ddl_fk_language_id_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Page_Load has already rebound the grid for the newly chosen language, so matching
            // the number text against each data key (for example "5" against key 5) loads that
            // entry's name and status in the new language.
            if (txt_Nr.Text != "")
            {
                for (int i = 0; i < TableGrid.Items.Count; i++)
                {
                    if (TableGrid.DataKeys[i].ToString() == txt_Nr.Text)
                    {
                        FillGUIFields(TableGrid.Items[i]);
                    }
                }
            }
            LoadGrid();
            TabBar1.SelectedTab = 0;
        }

        /// <summary>
        /// Copies number, name and status from a grid row into the edit fields and enables Delete
        /// for that row.
        /// </summary>
        private void FillGUIFields(DataGridItem dataRow)
        {
            txt_Nr.Text = dataRow.Cells[1].Text;
            // The grid renders an empty cell as "&nbsp;", so it is turned back into a space before
            // the name goes into the edit field.
            txt_name.Text = dataRow.Cells[2].Text.Replace("&nbsp;", " ");
            // Clearing the selection first matters because a DropDownList rejects having two items
            // marked selected.
            ddl_status.SelectedIndex = -1;
            // The cell text must be "0" or "1"; any other value finds no item here.
            ddl_status.Items.FindByValue(dataRow.Cells[3].Text).Selected = true;
            butDelete.Enabled = true;
        }

        /// <summary>
        /// An empty number means a new entry: the next number is taken as max+1 within the chosen
        /// language, and then the stored procedure saves the row.
        /// </summary>
        protected void Save_Click(object sender, System.EventArgs e)
        {
            string sID;
            //parameter
            SqlParameter[] spa = new SqlParameter[5];

            //testen, dass die ID vorhanden ist
            sID = txt_Nr.Text.Trim();
            // For example, if Region's highest id for language 2 is 7, the new entry gets 8.
            if (sID == "")
            {
                //nummerieren
                SqlParameter[] sparaID = new SqlParameter[1];
                sparaID[0] = new SqlParameter("@fk_language_id", SqlDbType.Int);
                sparaID[0].Value = Utility.ToInt32(this.ddl_fk_language_id.SelectedItem.Value, -1);

                string query = string.Empty;

                // The id column name depends on the table: marital_status_id, supplement_id for
                // the four Supplement tables, and otherwise the table name plus "_id", such as
                // Branch_id.
                if (tables[selectedTab] == "Maritalstatus")
                {
                    query = string.Format("Select max(marital_status_id)+1 From NL_{0} Where fk_language_id = @fk_language_id", tables[selectedTab]);
                }
                else
                {
                    if (tables[selectedTab].StartsWith("Supplement"))
                    {
                        query = string.Format("Select max(supplement_id)+1 From NL_{0} Where fk_language_id = @fk_language_id", tables[selectedTab]);
                    }
                    else
                    {
                        query = string.Format("Select max({0}_id)+1 From NL_{0} Where fk_language_id = @fk_language_id", tables[selectedTab]);

                    }
                }

                sID = DB.ExecuteScalar(query, sparaID);
                // An empty result, meaning the language has no entries in this table yet, starts
                // the numbering at 1.
                if (sID == "")
                    sID = "1";
            }

            // A typed number that does not parse, such as "abc", shows the error label and saves
            // nothing.
            if (IsNumber(sID))
            {

                spa[0] = new SqlParameter("@caption", SqlDbType.VarChar, 50);
                // The table name passed as @caption tells the procedure which list to write.
                spa[0].Value = tables[selectedTab];
                spa[1] = new SqlParameter("@id", SqlDbType.Int);
                spa[1].Value = sID;
                spa[2] = new SqlParameter("@name", SqlDbType.VarChar, 50);
                spa[2].Value = txt_name.Text.Trim().Replace("'", "''");
                spa[3] = new SqlParameter("@status", SqlDbType.Int);
                spa[3].Value = ddl_status.SelectedItem.Value;
                spa[4] = new SqlParameter("@fk_language_id", SqlDbType.Int);
                spa[4].Value = ddl_fk_language_id.SelectedItem.Value;

                DB.ExecuteNonQuerySP("NL_StandardAdminSave", spa);
                // The fields keep their values after saving, so a second Save with the same number
                // addresses the same id again.
                LoadGrid();
            }
            else
                lblError.InnerHtml = CULabelling.getString("NumberRequiredLabel");
        }

        protected void Delete_Click(object sender, System.EventArgs e)
        {
            // This only shows the confirmation panel; the row is deleted in YesDelete_Click.
            Question.Visible = true;
        }

        /// <summary>
        /// Deletes the entry identified by the number field and the chosen language from the
        /// current tab's table; a failure shows an error, and in both cases the fields are cleared
        /// and the grid reloaded.
        /// </summary>
        protected void YesDelete_Click(object sender, System.EventArgs e)
        {
            try
            {
                string query = string.Empty;

                SqlParameter[] spaID = new SqlParameter[2];
                spaID[0] = new SqlParameter("@fk_language_id", SqlDbType.Int);
                spaID[0].Value = Utility.ToInt32(this.ddl_fk_language_id.SelectedItem.Value, -1);
                if (tables[selectedTab] == "Maritalstatus")
                {
                    query = string.Format("Delete NL_{0} Where fk_language_id = @fk_language_id AND Marital_status_id = @Marital_status_id",
                                               tables[selectedTab]);
                    spaID[1] = new SqlParameter("@Marital_status_id", SqlDbType.Int);
                    spaID[1].Value = Utility.ToInt32(this.txt_Nr.Text, -1);
                }
                else
                {
                    query = string.Format("Delete NL_{0} Where fk_language_id = @fk_language_id AND {1}_id = @id",
                                             tables[selectedTab], tables[selectedTab].StartsWith("Supplement") ? "supplement" : tables[selectedTab]);
                    spaID[1] = new SqlParameter("@id", SqlDbType.Int);
                    spaID[1].Value = Utility.ToInt32(this.txt_Nr.Text, -1);
                }

                DB.ExecuteNonQuery(query, spaID);
            }
            catch
            {
                lblError.InnerHtml = CULabelling.getString("DeleteErrorMessage");
            }

            // These steps run after both success and failure, so a failed delete also clears the
            // edit fields.
            txt_Nr.Text = "";
            txt_name.Text = "";
            butDelete.Enabled = false;

            LoadGrid();
        }

        /// <summary>
        /// Hier werden mit der Datenbank alle Elemente geladen und im DataGrid angezeigt
        /// </summary>
        private void LoadGrid()
        {
            // Das Datenfeld InvestorType wird im Datenbank per Datenbankmethode gespeichert
            // Darum wird die Liste dieses Feldes bei der Datenbank per Datenbankmethode angefordert
            if ("InvestorType".Equals(tables[selectedTab], StringComparison.OrdinalIgnoreCase))
            {
                SqlParameter[] spaID = new SqlParameter[1];
                spaID[0] = new SqlParameter("@fk_language_id", SqlDbType.Int);
                spaID[0].Value = ddl_fk_language_id.SelectedItem.Value;

                // InvestorType has its own procedure, which takes only the language; the other
                // tabs share NL_StandardAdminList, with the table name as @caption.
                DSTable = DB.GetDatasetSP("udsp_Get_NL_InvestorType", spaID);
            }
            else
            {
                SqlParameter[] spaID = new SqlParameter[2];
                spaID[0] = new SqlParameter("@caption", SqlDbType.VarChar, 50);
                spaID[0].Value = tables[selectedTab];
                spaID[1] = new SqlParameter("@fk_language_id", SqlDbType.Int);
                spaID[1].Value = ddl_fk_language_id.SelectedItem.Value;

                DSTable = DB.GetDatasetSP("NL_StandardAdminList", spaID);
            }


            TableGrid.DataSource = DSTable;
            // Both result sets must contain an "ID" column, because the language handler compares
            // DataKeys against the number field.
            TableGrid.DataKeyField = "ID";
            TableGrid.DataBind();
        }

        protected void butNoDelete_Click(object sender, System.EventArgs e)
        {
            // Page_Load hides the panel on each request anyway, so this keeps it hidden for the
            // rest of this response.
            Question.Visible = false;
        }

        //Hilfsmethode, ob value eine Zahl ist 
        private bool IsNumber(String val)
        {
            // int.TryParse accepts only whole numbers within Int32 range: "12" passes, while "1.5"
            // and "99999999999" do not.
            int val2;
            return int.TryParse(val, out val2);
        }
    }
}
