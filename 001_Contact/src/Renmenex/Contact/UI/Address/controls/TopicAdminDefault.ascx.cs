/*
 * Lets an administrator list, create, edit and unlink the topics of one category. Page_Load runs
 * first on every request: it rebuilds the UI language, the requested language, the selected tab
 * and the Category id from the query string and the categories table, and it fills the language,
 * status and parent lists only on the first load. It then binds the grid. Clicking Edit in the
 * grid runs FillGUIFields, which copies a row's cells into the form and sets txt_Nr. Save_Click
 * and YesDelete_Click read txt_Nr together with the Category that Page_Load has already worked
 * out. A setting named "SMS" decides which form fields and grid columns are shown and which stored
 * procedure saves a topic.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Microsoft.ApplicationBlocks.Data;
using static Renmenex.ContentUpdate.Identity;
using System.Linq;
using Renmenex.MultiText;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;

namespace Renmenex.Contact.UI.Address.controls
{
    /// <summary>
    /// Plain fields such as Category, Language and CategoryEditText are not kept between requests.
    /// Page_Load works them out again each time before any click handler runs.
    /// </summary>
    public class TopicAdminDefault : System.Web.UI.UserControl
    {
        protected Labelling LocRM;
        /// <summary>
        /// Index of the highlighted tab: taken from the Tab query value, otherwise 0.
        /// </summary>
        int SelectedTab;
        /// <summary>
        /// Category id kept as text. It is set only when the Category query value parses as an
        /// integer; otherwise it becomes the first category's id. Queries use "0" when it is still
        /// empty.
        /// </summary>
        string Category;
        protected DataSet DSLanguage;
        protected DataSet DSTable;
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// UI language id kept as text. It stays "0" when reading UILanguageId throws.
        /// </summary>
        protected string MaskLanguage;
        /// <summary>
        /// Topic language from the lang query value or the default language. It is used only when
        /// building the tab links.
        /// </summary>
        string Language;
		protected string CutCopyMessage;
	    protected string ConfirmDeleteFormatMessage;
	    protected string PasteMessage;
	    protected string SafariPasteMessage;

        protected HtmlGenericControl TitleLabel;
        protected TabBar TabBar1;
        protected ValidationSummary summary;
        protected HtmlGenericControl TitlePartLabel;
        protected HtmlGenericControl lblNumber;
        protected HtmlGenericControl txt_Nr;
        protected HtmlGenericControl lblNotation;
        protected TextBox txt_name;
        protected HtmlGenericControl lblLanguage;
        protected DropDownList ddl_fk_language_id;
        protected HtmlGenericControl lblStatus;
        protected DropDownList ddl_status;
        protected HtmlGenericControl lblParentID;
        protected DropDownList ddlParentID;
        protected HtmlGenericControl SenderLI;
        protected HtmlGenericControl SMSSenderLabel;
        protected CheckBox smssenderbox;
        protected HtmlGenericControl RecipientLI;
        protected HtmlGenericControl SMSRecipientLabel;
        protected CheckBox smsrecipientbox;
        protected HtmlGenericControl CodeLI;
        protected HtmlGenericControl SMSCodeLabel;
        protected TextBox smscodebox;
        protected RangeValidator codevalidator;
        protected HtmlGenericControl lblPosition;
        protected TextBox txtPosition;
        protected HtmlGenericControl liShowText;
        protected HtmlGenericControl lblShowText;
        protected CheckBox chkShowText;
        protected HtmlGenericControl lblError;
        protected Panel pnlWysiwyg;
        protected HtmlGenericControl lblText;
        protected Renmenex.MultiText.FreeTextBox FreeTextBox1;
        protected Button butSave;
        protected Button butDelete;
        protected Button butClear;
        protected DataGrid TableGrid;
        protected Panel Question;
        protected HtmlGenericControl DeleteTitleLabel;
        protected ImageButton DeleteCloseImageButton;
        protected HtmlGenericControl lblDeleteQuestion;
        protected Button butYesDelete;
        protected Button butNoDelete;

		/// <summary>
		/// True only when the current category's edittext column parses as true and the
		/// CategoryTextEditable setting is on. It controls whether the show-text row and the editor
		/// panel are visible.
		/// </summary>
		private bool CategoryEditText = false;

        /// <summary>
        /// InitializeComponent attaches the grid's EditCommand handler before base.OnInit, so Edit
        /// clicks reach TableGrid_EditCommand on postback.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            //
            // CODEGEN: This call is required by the ASP.NET Web Form Designer.
            //
            InitializeComponent();
            base.OnInit(e);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.TableGrid.EditCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.TableGrid_EditCommand);
        }

        protected void Page_Load(object sender, EventArgs e)
        {

            // Any exception from UILanguageId is swallowed, which leaves the default "0".
            MaskLanguage = "0";
            try
            {
                MaskLanguage = UILanguageId.ToString();
            }
            catch { }
            this.CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));

            if (Request.QueryString["lang"] != null)
                Language = Request.QueryString["lang"];
            else
                Language = UtilCommon.GetDefaultLanguage().ToString();

            SelectedTab = 0;
            Question.Visible = false; //der erhält sich zwischen PostBacks
            if (Request.QueryString["Tab"] != null)
            {
                // Convert.ToInt32 throws on a non-numeric Tab value. A Category value that does
                // not parse is ignored instead and replaced further down.
                SelectedTab = System.Convert.ToInt32(Request.QueryString["Tab"]);
            }

            if(Request.QueryString["Category"] != null)
            {
                int categoryId;
                if (int.TryParse(Request.QueryString["Category"], out categoryId))
                    Category = categoryId.ToString();
            }

           
             // Tabs come from the categories stored in the UI language, not in the lang query
             // language.
             DataSet dsTab = DB.GetDataset("Select * From NL_Categories Where fk_language_id = " +
                Convert.ToInt32(MaskLanguage));


            int numTabCaptions = dsTab.Tables[0].Rows.Count;
            string[] TabCaption, TabLink;
            TabCaption = new string[numTabCaptions];
            TabLink = new string[numTabCaptions];
            // Example: with three categories and no Category value, Category becomes row 0's id,
            // and tab 1's link is "../TopicAdmin.aspx?Tab=1&Category=" plus row 1's id plus
            // "&lang=" plus Language.
            if (numTabCaptions > 0)
            {
                if (string.IsNullOrEmpty(Category))
                {
                    Category = dsTab.Tables[0].Rows[0]["categories_id"].ToString();
                }
                for (int i = 0; i < numTabCaptions; i++)
		        {
			        TabCaption[i] = dsTab.Tables[0].Rows[i]["categories"].ToString();
			        TabLink[i] = "../TopicAdmin.aspx?Tab=" + 
                        i + 
                        "&Category=" +
                        dsTab.Tables[0].Rows[i]["categories_id"].ToString() +
                        "&lang="+Language;

                    // Only the row matching the current Category sets CategoryEditText. If no row
                    // matches, it stays false.
                    if (Category == dsTab.Tables[0].Rows[i]["categories_id"].ToString())
                    {
                        bool.TryParse(dsTab.Tables[0].Rows[i]["edittext"].ToString(), out CategoryEditText);
                        CategoryEditText = CategoryEditText && UtilCommon.IsSettingTrue("CategoryTextEditable");
                    }
		        }  
            }
            else
            {
                // With no categories, saving is disabled and the tab bar receives empty caption
                // and link arrays.
                lblError.InnerHtml = "Keine Kategorien erfasst!";
                butSave.Enabled = false;
                
            }
           
	        TabBar1.TabCaption = TabCaption;
	        TabBar1.TabLinks = TabLink;
	        TabBar1.SelectedTab = SelectedTab;
            // The lists are filled only on the first request. Postbacks rely on view state to keep
            // their items and selections.
            if (!this.Page.IsPostBack)
            {
                // The same SMS check hides grid columns 7 to 9 in LoadGrid and picks the stored
                // procedure in Save_Click.
                if (Renmenex.ContentUpdate.Utility.GetSettingValue("SMS") != "1")
                {
                    CodeLI.Visible = false;
                    RecipientLI.Visible = false;
                    SenderLI.Visible = false;
                }

                DSLanguage = DB.GetDataset("Select language_id , name From Language Where active = 1");
                ddl_fk_language_id.DataSource = DSLanguage;
                ddl_fk_language_id.DataTextField = "name";
                ddl_fk_language_id.DataValueField = "language_id";
                ddl_fk_language_id.DataBind();

                butDelete.Enabled = false;
                // The values "0" and "1" are what FillGUIFields looks up from grid cell 3.
                ddl_status.Items.Insert(0, new ListItem("inaktiv", "0"));
                ddl_status.Items.Insert(1, new ListItem("aktiv", "1"));

                // Passing "0" excludes no topic, so every topic of the category in the UI language
                // is offered as a parent.
                fillParentID("0");
            }
            this.Labelling();

            // A chained assignment: both the show-text row and the editor panel take the value of
            // CategoryEditText.
            this.liShowText.Visible = this.pnlWysiwyg.Visible = CategoryEditText;

            FreeTextBox1.EnableHtmlMode = false;
			FreeTextBox1.SupportFolder = GetSupportFolder();

			FreeTextBox1.DesignModeCss = GetCssFolder();



            // An empty editor gets "&nbsp;" in Firefox and a single space in other browsers.
            // Save_Click strips either placeholder before storing.
            if (Request.Browser.Browser.IndexOf("Firefox", StringComparison.OrdinalIgnoreCase) >= 0
                && string.IsNullOrEmpty(FreeTextBox1.Text))
                FreeTextBox1.Text = "&nbsp;";
            else if (string.IsNullOrEmpty(FreeTextBox1.Text))
            {
                FreeTextBox1.Text = " ";
            }

            // The grid is bound on every request, including postbacks, so it follows the current
            // language selection.
            LoadGrid();
            

        }

        /// <summary>
        /// Every text comes from CULabelling, which was built for MaskLanguage. The column indices
        /// 0 to 3, 11 and 12 must match the grid layout that FillGUIFields reads.
        /// </summary>
        private void Labelling()
		{
            TitleLabel.InnerText = CULabelling.getString("CategoriesLabel");
			TitlePartLabel.InnerText = CULabelling.getString("CategoriesLabel");
			lblNumber.InnerText = CULabelling.getString("NumberLabel");
			lblNotation.InnerText = CULabelling.getString("NotationLabel");
			lblLanguage.InnerText = CULabelling.getString("LanguageLabel");
			lblStatus.InnerText = CULabelling.getString("StatusLabel");			
			
			lblDeleteQuestion.InnerHtml = CULabelling.getString("DeleteQuestionMessage");
			DeleteTitleLabel.InnerText = CULabelling.getString("DeleteButton");
            lblParentID.InnerHtml = CULabelling.getString("ParentCategorieLabel");
            SMSRecipientLabel.InnerText = CULabelling.getString("SMSRecipientLabel");
            SMSSenderLabel.InnerText = CULabelling.getString("SMSSenderLabel");
            SMSCodeLabel.InnerText = CULabelling.getString("SMSCodeLabel");
            lblPosition.InnerText = CULabelling.getString("PositionLabel");
            lblShowText.InnerText = CULabelling.getString("ShowTextLabel");
            lblText.InnerText = CULabelling.getString("DetailTextLabel");

			butDelete.Text = CULabelling.getString("DeleteButton");
			butClear.Text = CULabelling.getString("ClearButton");
			butSave.Text = CULabelling.getString("SaveButton");
			butNoDelete.Text = CULabelling.getString("NoButton");
			butYesDelete.Text = CULabelling.getString("YesButton");
			TableGrid.Columns[0].HeaderText = "";
			TableGrid.Columns[1].HeaderText = CULabelling.getString("NumberLabel");
			TableGrid.Columns[2].HeaderText = CULabelling.getString("NameLabel"); 
			TableGrid.Columns[3].HeaderText = CULabelling.getString("StatusLabel");
            TableGrid.Columns[11].HeaderText = CULabelling.getString("ShowTextLabel");
            TableGrid.Columns[12].HeaderText = CULabelling.getString("PositionLabel");
        }

        /// <summary>
        /// Candidate parents are topics linked to the current category in the UI language, minus
        /// topicsID itself so a topic cannot be chosen as its own parent. For example,
        /// fillParentID("5") lists every category topic except id 5. "Keine", with value "0", is
        /// inserted after binding, so it is always the first entry.
        /// </summary>
        private void fillParentID(string topicsID)
        {
            string sql = "SELECT NL_CATEGORIES_TOPICS.fk_topics_id AS ID, NL_TOPICS.topics AS Name";
            sql += " FROM NL_CATEGORIES_TOPICS INNER JOIN NL_TOPICS ON NL_CATEGORIES_TOPICS.fk_topics_id = NL_TOPICS.topics_id";
            sql += " WHERE (NL_CATEGORIES_TOPICS.fk_categories_id = " + (string.IsNullOrEmpty(Category) ? "0" : Category) + ") AND (NL_TOPICS.fk_language_id = " + MaskLanguage + ")";
            // Convert.ToInt32 throws when topicsID is not numeric.
            sql += " AND NOT(NL_TOPICS.topics_id = " + Convert.ToInt32(topicsID) + ")";
            ddlParentID.DataSource = DB.GetDataset(sql);
            ddlParentID.DataTextField = "Name";
            ddlParentID.DataValueField = "ID";
            ddlParentID.DataBind();
            ddlParentID.Items.Insert(0, new ListItem("Keine", "0"));
        }

        /// <summary>
        /// Calls NL_ListTopicsAdmin with the category id, or 0, and the selected language id. The
        /// language dropdown must therefore have a selected item. DataKeyField "ID" supplies the
        /// keys that ddl_fk_language_id_SelectedIndexChanged compares with txt_Nr.
        /// </summary>
        private void LoadGrid()
        {
            string sql = "NL_ListTopicsAdmin " + 
                (string.IsNullOrEmpty(Category) ? "0" : Category) + "," + 
                Convert.ToInt32(ddl_fk_language_id.SelectedItem.Value);

            DSTable = DB.GetDataset(sql);

            // With SMS off, columns 7 to 9 are hidden. TableGrid_ItemDataBound then skips the SMS
            // literals, and FillGUIFields checks the visibility of cell 7 before reading them.
            if (Renmenex.ContentUpdate.Utility.GetSettingValue("SMS") != "1")
            {
                TableGrid.Columns[7].Visible = false;
                TableGrid.Columns[8].Visible = false;
                TableGrid.Columns[9].Visible = false;
            }

            TableGrid.DataSource = DSTable;
            TableGrid.DataKeyField = "ID";
            TableGrid.DataBind();
            TableGrid.Visible = true;

            
        }
        
        
        /// <summary>
        /// An empty txt_Nr means a new topic. Its id is the highest fk_topics_id over all category
        /// links plus one, for example 41 gives "42". An empty result, when there are no links,
        /// becomes "1". The non-SMS branch sends text, ShowText and position to NL_SaveTopic. The
        /// SMS branch sends sender, recipient and code to NL_SaveTopicSMS instead, without text or
        /// position.
        /// </summary>
        protected void Save_Click(object sender, EventArgs e)
        {
            if (Renmenex.ContentUpdate.Utility.GetSettingValue("SMS") != "1")
            {
                SqlParameter[] parameters = new SqlParameter[9];
                string NewNr = txt_Nr.InnerText;
                if (NewNr == "")
                {
                    NewNr = DB.GetScalar("Select max(fk_topics_id)+1 From NL_CATEGORIES_TOPICS ").ToString();
                    if (NewNr == "")
                    {
                        NewNr = "1";
                    }
                }
                parameters[0] = new SqlParameter("@categories_id", SqlDbType.Int);
                // The id is passed as text to an Int parameter; the provider converts it when the
                // command runs.
                parameters[0].Value = (string.IsNullOrEmpty(Category) ? "0" : Category);
                parameters[1] = new SqlParameter("@topics_id", SqlDbType.Int);
                parameters[1].Value = NewNr;
                parameters[2] = new SqlParameter("@name", SqlDbType.NVarChar, 500);
                parameters[2].Value = txt_name.Text;
                parameters[3] = new SqlParameter("@status", SqlDbType.Int);
                parameters[3].Value = ddl_status.SelectedItem.Value;
                parameters[4] = new SqlParameter("@fk_language_id", SqlDbType.Int);
                parameters[4].Value = ddl_fk_language_id.SelectedItem.Value;
                parameters[5] = new SqlParameter("@parent_topics_id", SqlDbType.Int);
                parameters[5].Value = ddlParentID.SelectedItem.Value;
                parameters[6] = new SqlParameter("@text", SqlDbType.NText);

				// This removes the editor placeholder added in Page_Load: leading spaces first,
				// then one leading "&nbsp;" (6 characters). For example, "  &nbsp;Intro" is stored
				// as "Intro".
				string value = FreeTextBox1.Text.TrimStart(new char[] { ' ' });
				if (value.IndexOf("&nbsp;") == 0) value = value.Substring(6);

                parameters[6].Value = value;
                parameters[7] = new SqlParameter("@ShowText", SqlDbType.Bit);
                parameters[7].Value = chkShowText.Checked;
                // int.TryParse writes 0 when it fails, so an empty or non-numeric position is
                // saved as 0, not 1.
                int position = 1;
                int.TryParse(txtPosition.Text, out position);
                parameters[8] = new SqlParameter("@position", SqlDbType.Int);
                parameters[8].Value = position;

                DB.Execute("NL_SaveTopic", parameters);

            }
            else//Save with SMS
            {   
                // This branch fills the same first six parameters, including the same new-id
                // calculation, as the branch above.
                SqlParameter[] parameters = new SqlParameter[9];
                string NewNr = txt_Nr.InnerText;
                if (NewNr == "")
                {
                    NewNr = DB.GetScalar("Select max(fk_topics_id)+1 From NL_CATEGORIES_TOPICS ").ToString();
                    if (NewNr == "")
                    {
                        NewNr = "1";
                    }
                }
                parameters[0] = new SqlParameter("@categories_id", SqlDbType.Int);
                parameters[0].Value = (string.IsNullOrEmpty(Category) ? "0" : Category);
                parameters[1] = new SqlParameter("@topics_id", SqlDbType.Int);
                parameters[1].Value = NewNr;
                parameters[2] = new SqlParameter("@name", SqlDbType.NVarChar, 500);
                parameters[2].Value = txt_name.Text;
                parameters[3] = new SqlParameter("@status", SqlDbType.Int);
                parameters[3].Value = ddl_status.SelectedItem.Value;
                parameters[4] = new SqlParameter("@fk_language_id", SqlDbType.Int);
                parameters[4].Value = ddl_fk_language_id.SelectedItem.Value;
                parameters[5] = new SqlParameter("@parent_topics_id", SqlDbType.Int);
                parameters[5].Value = ddlParentID.SelectedItem.Value;
                parameters[6] = new SqlParameter("@smssender", SqlDbType.Bit);
                parameters[6].Value = smssenderbox.Checked;
                parameters[7] = new SqlParameter("@smsrecipient", SqlDbType.Bit);
                parameters[7].Value = smsrecipientbox.Checked;
                // The SMS code parameter is VarChar with size 4.
                parameters[8] = new SqlParameter("@smscode", SqlDbType.VarChar, 4);
                parameters[8].Value = smscodebox.Text;

                DB.ExecuteNonQuerySP("NL_SaveTopicSMS", parameters);
            }
            
            // Rebinding after the save shows the new or changed row. The form fields keep their
            // values, so a new topic still has an empty txt_Nr.
            LoadGrid();
        }

		/// <summary>
		/// Rebinds the grid for the newly chosen language. If a topic is loaded, its row is found
		/// by data key and the form is refilled from that row, which reloads the detail text in the
		/// new language.
		/// </summary>
		protected void ddl_fk_language_id_SelectedIndexChanged(object sender, EventArgs e)
		{
			LoadGrid();
			if (txt_Nr.InnerText != "")
			{
				for (int i = 0; i < TableGrid.Items.Count; i++)
					if (TableGrid.DataKeys[i].ToString() == txt_Nr.InnerText)
					{
						FillGUIFields(TableGrid.Items[i]);
					}
			}
			LoadGrid();
		}
        
        /// <summary>
        /// Cell layout this method relies on: 1 id, 2 name, 3 status, 4 parent id, 7 to 9 SMS
        /// literals, 11 show-text flag, 12 position. The detail text is not in the grid, so it is
        /// fetched from NL_TOPICS for the row's id and the selected language. The editor is emptied
        /// when no row exists in that language.
        /// </summary>
        private void FillGUIFields(DataGridItem dataRow)
        {
			string sql = "Select text from NL_TOPICS where topics_id = " + Convert.ToInt32(dataRow.Cells[1].Text) + " and fk_language_id = " + Convert.ToInt32(ddl_fk_language_id.SelectedValue);
            DataSet ds = DB.GetDataset(sql);
            if (0 < ds.Tables[0].Rows.Count)
            {
                string text = ds.Tables[0].Rows[0]["text"].ToString();
                FreeTextBox1.Text = text;
            }
            else
            {
                FreeTextBox1.Text = "";
            }
            txt_Nr.InnerText = dataRow.Cells[1].Text;  
			// Empty grid cells render as "&nbsp;", so it is replaced before the value goes back
			// into a text box.
			txt_name.Text = dataRow.Cells[2].Text.Replace("&nbsp;", " ");
            // Clearing the selection first leaves only one item selected. The status cell must
            // hold "0" or "1", because FindByValue returns null for any other value.
            ddl_status.SelectedIndex = -1;
            ddl_status.Items.FindByValue(dataRow.Cells[3].Text).Selected = true;
            // Accepts "1" or "true" in any letter case; anything else leaves the box unchecked.
            chkShowText.Checked = dataRow.Cells[11].Text.Equals("1") || dataRow.Cells[11].Text.Equals("true", StringComparison.OrdinalIgnoreCase);
            txtPosition.Text = dataRow.Cells[12].Text.Replace("&nbsp;", "");

			// The parent list is rebuilt without this topic before the stored parent is selected.
			// That parent id must therefore be one of the category's other topics in the UI
			// language.
			fillParentID(dataRow.Cells[1].Text);
            ddlParentID.SelectedIndex = -1;
            // A missing parent renders as "&nbsp;" and maps to the "Keine" entry.
            if (dataRow.Cells[4].Text != "&nbsp;")
            {
                ddlParentID.Items.FindByValue(dataRow.Cells[4].Text).Selected = true;
            }
            else
            {
                ddlParentID.Items.FindByValue("0").Selected = true;
            }
            // Delete becomes usable only after a topic has been loaded, because YesDelete_Click
            // needs txt_Nr.
            butDelete.Enabled = true;

            // The SMS literals hold the "Ja" or "Nein" written by TableGrid_ItemDataBound. Finding
            // "Ja" checks the box.
            if (dataRow.Cells[7].Visible)
            {
                if (((Literal)dataRow.Cells[7].Controls[0]).Text.IndexOf("Ja")>-1)
                {
                    smssenderbox.Checked = true;
                }
                else
                {
                    smssenderbox.Checked = false;
                }

                if (((Literal)dataRow.Cells[8].Controls[0]).Text.IndexOf("Ja") > -1)
                {
                    smsrecipientbox.Checked = true;
                }
                else
                {
                    smsrecipientbox.Checked = false;
                }
                smscodebox.Text = ((Literal)dataRow.Cells[9].Controls[0]).Text;
            }
        
        }

  
        /// <summary>
        /// Loads the clicked row into the form. The grid itself is not switched into edit mode.
        /// </summary>
        private void TableGrid_EditCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
        {
            FillGUIFields(e.Item);
        }

        protected void Delete_Click(object sender, EventArgs e)
        {
            // Page_Load hides this panel on every request, so it appears only in the response to
            // this click.
            Question.Visible = true;
        }
        /// <summary>
        /// Deletes only the link between the topic in txt_Nr and the current category; no NL_TOPICS
        /// row is removed here. An empty txt_Nr makes Convert.ToInt32 throw, which lands in the
        /// catch. The redirect to the active tab runs in either case.
        /// </summary>
        protected void YesDelete_Click(object sender, EventArgs e)
        {
            try
            {
                    DB.Execute("DELETE FROM nl_categories_topics WHERE fk_topics_id = " +
                    Convert.ToInt32(txt_Nr.InnerText) + " AND fk_categories_id=" +
                    (string.IsNullOrEmpty(Category) ? "0" : Category));
            }
            catch
            {
                lblError.InnerHtml = CULabelling.getString("DeleteErrorMessage ");
            }

            Response.Redirect("Address/" + TabBar1.ActiveLink);
            
        }
        /// <summary>
        /// Redirecting to the active tab reloads the page as a fresh request, which empties the
        /// form.
        /// </summary>
        protected void Clear_Click(object sender, EventArgs e)
        {
            Response.Redirect("Address/" + TabBar1.ActiveLink);
        }
        protected void butNoDelete_Click(object sender, EventArgs e)
        {
            Question.Visible = false;
        }
        /// <summary>
        /// Runs only for data rows, and only while the SMS columns are visible. The bit columns
        /// become "Ja" or "Nein"; a null or unparsable value counts as false. FillGUIFields later
        /// reads these literals back into the checkboxes.
        /// </summary>
        protected void TableGrid_ItemDataBound(object sender, DataGridItemEventArgs e)
        {
           
            if(e.Item.ItemType==ListItemType.Item||e.Item.ItemType==ListItemType.AlternatingItem)
            {
                if (TableGrid.Columns[7].Visible)
                {
                    Literal sender2 = (Literal)e.Item.FindControl("SenderLiteral");
                    Literal recipient2 = (Literal)e.Item.FindControl("RecipientLiteral");
                    Literal code2 = (Literal)e.Item.FindControl("CodeLiteral");
                    DataRowView row = (DataRowView)e.Item.DataItem;
                    bool isSender = false;
                    bool recipient = false;
                    string code = "";
                    
                    bool.TryParse(row["smssender"].ToString(), out isSender);
                    bool.TryParse(row["smsrecipient"].ToString(), out recipient);
                    code = row["smscode"].ToString();
                   
                    
                    if (isSender == true)
                    {
                        sender2.Text = "Ja";
                    }
                    else
                    {
                        sender2.Text = "Nein";
                    }

                    if (recipient == true)
                    {
                        recipient2.Text = "Ja";
                    }
                    else
                    {
                        recipient2.Text = "Nein";
                    }

                    code2.Text = code;
                }
            }
        }

		protected string GetSupportFolder()
		{
            string urlFormat = "{0}{1}{2}img/wysiwyg10/";
			string scheme = "";
			if (Request.Url.Scheme == Uri.UriSchemeHttp)
			{
				scheme = "http://";
			}
			else if (Request.Url.Scheme == Uri.UriSchemeHttps)
			{
				scheme = "https://";
			}
			string port = "";
			if (!Request.Url.IsDefaultPort)
			{
				port = ":" + Request.Url.Port.ToString();
			}
			string domain = Request.Url.Host + port;

			string path = this.Page.Request.Path.ToLower().Replace("address/topicadmin.aspx", "");
            urlFormat = string.Format(urlFormat, scheme, domain, path);
            return urlFormat;
		}

		/// <summary>
		/// Builds the same scheme, host, port and trimmed path as GetSupportFolder, but ends in
		/// "css/wysiwyg10.css". The editor uses it as the stylesheet for its design mode.
		/// </summary>
		protected string GetCssFolder()
		{
            string urlFormat = "{0}{1}{2}css/wysiwyg10.css";
			string scheme = "";
			if (Request.Url.Scheme == Uri.UriSchemeHttp)
			{
				scheme = "http://";
			}
			else if (Request.Url.Scheme == Uri.UriSchemeHttps)
			{
				scheme = "https://";
			}
			string port = "";
			if (!Request.Url.IsDefaultPort)
			{
				port = ":" + Request.Url.Port.ToString();
			}
			string domain = Request.Url.Host + port;

			string path = this.Page.Request.Path.ToLower().Replace("address/topicadmin.aspx", "");
            urlFormat = string.Format(urlFormat, scheme, domain, path);
            return urlFormat;
		}
    }
}
