/*
 * Edits the display labels of form fields, grouped into five panels, for one chosen language. On
 * the first load it fills the language list and then binds five grids, each from the same query
 * with a different panel number; the captions and column headers are set on every request. Save
 * sends each grid row's text box value, with its row key and the selected language, to a stored
 * procedure and then rebinds all grids. Clear only rebinds.
 */
using System;
using System.Data;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using Microsoft.ApplicationBlocks.Data;
using Renmenex.Labelling;

namespace Renmenex.Contact.UI.Address.controls
{
    public class LabellingAddress : System.Web.UI.UserControl
    {
        /// <summary>
        /// LocRM supplies the button and column header texts through GetString, and CULabelling
        /// supplies the title through getString; both are built from the same language id.
        /// </summary>
        protected Labelling LocRM;
        protected Renmenex.Labelling.Labelling CULabelling;

        protected HtmlForm AdminObligatory;
        protected Panel pnlPerson;
        protected Panel pnlAddress;
        protected Panel pnlContact;
        protected Panel pnlInfo;
        protected Panel pnlPanel;
 
        protected DataSet DSTabBar;
        protected DataSet DSTabPosition;
        /// <summary>
        /// One set per grid, refilled by each LoadGrid call.
        /// </summary>
        protected DataSet DSPerson, DSInfo, DSAddress, DSContact, DSPanel;
        protected DataSet DSLng;
        protected string MaskLanguage;

        protected HtmlGenericControl TitleLabel;
        protected DropDownList ddlLanguage;
        protected DataGrid dgdPerson;
        protected DataGrid dgdAddress;
        protected DataGrid dgdContact;
        protected DataGrid dgdInfo;
        protected DataGrid dgdPanel;
        protected Button butSave;
        protected Button butClear;

        protected void Page_Load(object sender, System.EventArgs e)
        {
            // Falls back to language 0 when Identity.UILanguageId throws.
            MaskLanguage = "0";
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
            }
            catch 
            {
            }

            CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));
            LocRM = new Labelling(MaskLanguage);

            butSave.Text    = LocRM.GetString("butSave");
            butClear.Text   = LocRM.GetString("butClear");

            dgdPerson.Columns[0].HeaderText = LocRM.GetString("pnlPerson");
            dgdPerson.Columns[1].HeaderText = LocRM.GetString("dgdHeader1");
            
            dgdAddress.Columns[0].HeaderText = LocRM.GetString("pnlAddress");
            dgdAddress.Columns[1].HeaderText = LocRM.GetString("dgdHeader1");
            
            dgdContact.Columns[0].HeaderText = LocRM.GetString("pnlContact");
            dgdContact.Columns[1].HeaderText = LocRM.GetString("dgdHeader1");
            
            dgdInfo.Columns[0].HeaderText = LocRM.GetString("pnlInfo");
            dgdInfo.Columns[1].HeaderText = LocRM.GetString("dgdHeader1");

            dgdPanel.Columns[0].HeaderText = LocRM.GetString("pnlPanel");
            dgdPanel.Columns[1].HeaderText = LocRM.GetString("dgdHeader1");

            TitleLabel.InnerText = CULabelling.getString("AddressLabellingLabel");

            // setLanguage must run before LoadGrid, because buildSql reads the selected language
            // from ddlLanguage, which has no items until it is bound.
            if (!Page.IsPostBack)
            {
                setLanguage();
                LoadGrid();
            }
        }
        
        private void setLanguage()
        {
            // Only languages flagged active are offered. Their name is shown, and language_id is
            // the value passed to the queries and to the stored procedure.
            DSLng = DB.GetDataset("SELECT * FROM LANGUAGE WHERE active = 1");
            ddlLanguage.DataSource = DSLng;
            ddlLanguage.DataTextField = "name";
            ddlLanguage.DataValueField = "language_id";
            ddlLanguage.DataBind();
        }
        
        /// <summary>
        /// Returns the query for one panel of form 1: each field linked to that form and panel,
        /// with its label text in the selected language and its label key, ordered by
        /// panelposition. The inner join to MASK_LABELLING drops fields that have no label row for
        /// that language. Example: panel 3 with language 2 lists only the fields bound to
        /// dgdContact that have language-2 labels.
        /// </summary>
        private string buildSql(int panel)
        {
            string sql = "";
            sql = "SELECT";
            sql += " MASK_LABELLING.label_value AS label, NL_FORM_FORMFIELD.panelposition,";
            sql += " NL_FORMFIELD.description AS description, MASK_LABELLING.label_key AS key_label";
            sql += " FROM NL_FORMFIELD";
            sql += " INNER JOIN NL_FORM_FORMFIELD ON NL_FORMFIELD.formfield_id = NL_FORM_FORMFIELD.fk_formfield_id ";
            sql += " INNER JOIN MASK_LABELLING ON NL_FORMFIELD.formfield = MASK_LABELLING.label_key";
            sql += " WHERE (MASK_LABELLING.fk_language_id = " + Convert.ToInt32(ddlLanguage.SelectedItem.Value) + ")";
            sql += " AND (NL_FORM_FORMFIELD.panel = " + panel + ") AND (NL_FORM_FORMFIELD.fk_form_id = 1)";
            sql += " ORDER BY NL_FORM_FORMFIELD.panelposition";

            return sql;
        }

        /// <summary>
        /// Panel numbers 1 to 5 map to the person, address, contact, info and panel grids.
        /// butSave_Click uses the same mapping, so the two must change together.
        /// </summary>
        private void LoadGrid()
        {
            string sql = "";
            sql = buildSql(1);

            DSPerson = DB.GetDataset(sql);
            dgdPerson.DataSource = DSPerson;
            dgdPerson.DataBind();

            sql = "";
            sql = buildSql(2);
            DSAddress = DB.GetDataset(sql);
            dgdAddress.DataSource = DSAddress;
            dgdAddress.DataBind();

            sql = "";
            sql = buildSql(3);
            DSContact = DB.GetDataset(sql);
            dgdContact.DataSource = DSContact;
            dgdContact.DataBind();

            sql = "";
            sql = buildSql(4);
            DSInfo = DB.GetDataset(sql);
            dgdInfo.DataSource = DSInfo;
            dgdInfo.DataBind();

            sql = "";
            sql = buildSql(5);
            DSPanel = DB.GetDataset(sql);
            dgdPanel.DataSource = DSPanel;
            dgdPanel.DataBind();
        }

        /// <summary>
        /// The panel string both identifies the grid and forms the text box ID suffix, txbField1 to
        /// txbField5, that saveFields looks up.
        /// </summary>
        protected void butSave_Click(object sender, System.EventArgs e)
        {
            saveFields(dgdPerson, "1");
            saveFields(dgdAddress, "2");
            saveFields(dgdContact, "3");
            saveFields(dgdInfo, "4");
            saveFields(dgdPanel, "5");
            
            LoadGrid();
        }

        /// <summary>
        /// Sends each row's key from grid.DataKeys and its edited text, with the selected language,
        /// as arguments to NL_UpdateMaskLabelling, with single quotes doubled; It's goes out as
        /// 'It''s'. Rows are saved one at a time, so if one throws, the rows before it are already
        /// stored and the rest are skipped.
        /// </summary>
        private void saveFields(DataGrid grid, string panel)
        {
            TextBox t;
            string val = "";
            string sql = "";

            for (int i = 0; i < grid.Items.Count; i++)
            {
                t = (TextBox)grid.Items[i].Cells[1].FindControl("txbField" + panel);
                val = t.Text;

                try
                {
                    sql = "NL_UpdateMaskLabelling '" + Convert.ToString(grid.DataKeys[i]).Replace("'", "''") + "','" + val.Replace("'", "''") + "'," + Convert.ToInt32(ddlLanguage.SelectedItem.Value);
                    int cnt = DB.Execute(sql);
                }
                catch { throw; }
            }
        }

        /// <summary>
        /// Rebinds the grids from the database, which drops unsaved edits.
        /// </summary>
        protected void butClear_Click(object sender, System.EventArgs e)
        {
            LoadGrid();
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
