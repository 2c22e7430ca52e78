/*
 * Manages newsletter topics one category at a time, in several languages. A tab bar lists the
 * categories, a grid lists the selected category's topics, and a form edits, saves or deletes one
 * topic along with the set of languages it is offered in. Page_Load runs on every request: it
 * reads the UI language, content language, tab and category from the query string, rebuilds the
 * tab bar and always rebinds the grid, so click handlers run after the grid is loaded and must
 * call LoadGrid again to show their change. Clicking a grid row's edit command fills the form. The
 * topic number in txt_Nr is the shared state that Save_Click, SaveCheckList, DeleteCheckList and
 * YesDelete_Click read to decide which topic they act on, and an empty number means a new topic.
 * The SMS setting chooses between two save procedures and shows or hides the SMS fields and grid
 * columns.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.Labelling;
using Renmenex.ContentUpdate;
using System.Data.SqlClient;
using Renmenex.MultiText;

namespace Renmenex.Contact.UI.Address.controls
{
    /// <summary>
    /// Summary description for TopicAdmin.
    /// </summary>
    public class TopicAdminMultiLang : System.Web.UI.UserControl
    {
        protected Renmenex.Labelling.Labelling LocRM;
        /// <summary>
        /// Index of the highlighted tab, taken from the Tab query value; 0 when absent.
        /// </summary>
        private int SelectedTab;
        /// <summary>
        /// Category id from the query string, or the first category's id when none is given and
        /// categories exist; stays null when there are none, which the queries below send as 0.
        /// </summary>
        private string Category;
        protected System.Data.DataSet DSLanguage;
        /// <summary>
        /// Result of the last LoadGrid call, bound to TableGrid.
        /// </summary>
        protected System.Data.DataSet DSTable;
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// UI language id as a string, used for labels, the category tabs, the parent list and the
        /// language check list; "0" when the identity lookup throws.
        /// </summary>
        protected string MaskLanguage;
        /// <summary>
        /// Content language id of the topics being edited, from the lang query value or the default
        /// language; used by the grid, FillGUIFields and both saves.
        /// </summary>
        private string Language;

        //Javascript variables 
        protected string CutCopyMessage;
        protected string ConfirmDeleteFormatMessage;
        protected string PasteMessage;
        protected string SafariPasteMessage;
        /// <summary>
        /// True only when the selected category's edittext column parses as true and the
        /// CategoryTextEditable setting is on; it controls the detail text panel and the show-text
        /// option.
        /// </summary>
        private bool CategoryEditText = false;

        protected HtmlGenericControl TitleLabel;
        protected TabBar TabBar1;
        protected ValidationSummary summary;
        protected HtmlGenericControl TitlePartLabel;
        protected HtmlGenericControl lblNumber;
        protected HtmlGenericControl txt_Nr;
        protected HtmlGenericControl lblNotation;
        protected TextBox txt_name;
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
        protected HtmlGenericControl lblIndLanguage;
        protected CheckBox chkIndLanguage;
        protected HtmlGenericControl lblPosition;
        protected TextBox txtPosition;
        protected HtmlGenericControl liShowText;
        protected HtmlGenericControl lblShowText;
        protected CheckBox chkShowText;
        protected HtmlGenericControl lblError;
        protected Literal lblCategoryLang;
        protected CheckBoxList chkListLanguages;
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

        #region Web Form Designer generated code

        /// <summary>
        /// InitializeComponent runs before base.OnInit and attaches TableGrid.EditCommand to
        /// TableGrid_EditCommand, the only handler this code wires itself.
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
        #endregion

        /// <summary>
        /// Runs on every request, first load or postback. Labels, tab bar, editor setup and grid
        /// binding happen here each time. The status items, parent list and language list are
        /// filled only on the first load and are then kept by view state across postbacks.
        /// </summary>
        protected void Page_Load(object sender, System.EventArgs e)
        {
            lblError.InnerHtml = "";
            // LanguageID to Mask language
            MaskLanguage = "0";
            // If the identity lookup throws, the exception is swallowed and MaskLanguage keeps
            // "0".
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
            }
            catch { }
            // CULabelling resolves every label key on this control in the UI language.
            CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));

            // Choose the language from the querystring
            if (Request.QueryString["lang"] != null)
            {
                Language = Request.QueryString["lang"];
            }
            else
            {
                // Without a lang value the default content language is used, so the tab links
                // built below always carry an explicit lang.
                Language = UtilCommon.GetDefaultLanguage().ToString();
            }

            #region  ---- 1. Get Tab and Category Selection
            this.SelectedTab = 0;

            Question.Visible = false;

            if (Request.QueryString["Tab"] != null)
            {
                // A non-numeric Tab value makes Convert.ToInt32 throw a FormatException.
                this.SelectedTab = Convert.ToInt32(Request.QueryString["Tab"]);
            }
            if (Request.QueryString["Category"] != null)
            {
                this.Category = Request.QueryString["Category"];
            }
            #endregion (1)

            #region  ---- 2. Populate list of categories

            DataSet myDataSet = new DataSet();
            string[] CaptionList;
            string[] TabLinkList;
            int counter;

            SqlParameter[] param = new SqlParameter[1];
            param[0] = new SqlParameter("@fk_language_id", SqlDbType.Int);
            param[0].Value = MaskLanguage;

            // Categories are read in the UI language, so the tab captions follow the interface
            // language, not the content language being edited.
            myDataSet = DB.GetDataset("Select * From NL_Categories Where fk_language_id = @fk_language_id", param);

            counter = myDataSet.Tables[0].Rows.Count;
            CaptionList = new string[counter];
            TabLinkList = new string[counter];

            if (counter > 0)
            {
                // With no Category in the query string, the first row becomes the selected
                // category. This pairs with SelectedTab defaulting to 0, so the first tab is
                // highlighted.
                if (string.IsNullOrEmpty(Category))
                {
                    // Get the first cat if no cat is given
                    Category = myDataSet.Tables[0].Rows[0]["categories_id"].ToString();
                }

                for (int i = 0; i < counter; i++)
                {
                    //Get the information of this topic
                    CaptionList[i] = myDataSet.Tables[0].Rows[i]["categories"].ToString();
                    // Each tab link reloads the page with its own index, category id and the
                    // current content language; for example, row 2 with categories_id 7 and lang 1
                    // gives "../TopicAdmin.aspx?Tab=2&Category=7&lang=1".
                    TabLinkList[i] = "../TopicAdmin.aspx?Tab=" + i + "&Category=" + myDataSet.Tables[0].Rows[i]["categories_id"] + "&lang=" + Language;

                    if (Category == myDataSet.Tables[0].Rows[i]["categories_id"].ToString())
                    {
                        // bool.TryParse accepts only true or false text, in any case, which is
                        // what a boolean column gives through ToString. Any other value, such as
                        // "1" or an empty cell, leaves CategoryEditText false.
                        bool.TryParse(myDataSet.Tables[0].Rows[i]["edittext"].ToString(), out  CategoryEditText);
                        //show or hide text panel with the info "TopicsAllowDetailTextsInCategory"
                        this.CategoryEditText = this.CategoryEditText && Renmenex.ContentUpdate.UtilCommon.IsSettingTrue("CategoryTextEditable");
                    }
                }

            }
            else
            {
                lblError.InnerHtml = "Keine Kategorien erfasst!";
                // With no categories the save button is disabled, and the tab bar below still
                // receives the two empty arrays.
                butSave.Enabled = false;
            }

            TabBar1.TabCaption = CaptionList;
            TabBar1.TabLinks = TabLinkList;
            TabBar1.SelectedTab = SelectedTab;

            #endregion 2

            #region  ----------- 3. Populate all needed lists

            // These lists are filled once; inserting them again on each postback would add
            // duplicates to the copies restored from view state.
            if (this.Page.IsPostBack == false)
            {
                // hide for no SMS...
                if (Renmenex.ContentUpdate.Utility.GetSettingValue("SMS") != "1")
                {
                    // With SMS off the three SMS form rows are hidden; LoadGrid hides the matching
                    // grid columns under the same setting.
                    CodeLI.Visible = false;
                    RecipientLI.Visible = false;
                    SenderLI.Visible = false;
                }
                // hide or set the delete button
                butDelete.Enabled = false;

                // The status values "0" and "1" are the values FillGUIFields looks up from grid
                // column 5 and the values both save branches send as @status.
                ddl_status.Items.Insert(0, new ListItem(CULabelling.getString("PROD_Inactive"), "0"));
                // Text for Item number 1 -> Active
                ddl_status.Items.Insert(1, new ListItem(CULabelling.getString("ActiveLabel"), "1"));

                // Passing "0" excludes only a topic whose id is 0, so for a new topic every topic
                // of the category is offered as a parent.
                fillParentID("0");
                // Language choices are listed with names in the UI language; their values are the
                // language ids that FillCheckList matches and SaveCheckList saves.
                string sql = "select _CUB_LANGUAGES_ID, name AS fullname from udvw_CategoryLanguages WHERE fk_language_id = @fk_language_id";
                SqlParameter[] param1 = new SqlParameter[1];
                param1[0] = new SqlParameter("@fk_language_id", SqlDbType.Int);
                param1[0].Value = MaskLanguage;
                DataSet myDataSet1 = DB.GetDataset(sql, param1);
                chkListLanguages.DataSource = myDataSet1;
                chkListLanguages.DataTextField = "fullname";
                chkListLanguages.DataValueField = "_CUB_LANGUAGES_ID";
                chkListLanguages.DataBind();
                // For the labelling
            }
            Labelling();

            #endregion (3)

            // The show-text option and the editor panel appear only when CategoryEditText is true;
            // FillGUIFields repeats this before it sets the editor text.
            this.liShowText.Visible = this.pnlWysiwyg.Visible = this.CategoryEditText;
            #region  ---FREETEXTBOX --- 4. Fields/values(for  all topics, after selecting category

            // The editor's image folder and stylesheet are absolute URLs built from the current
            // request; see GetSupportFolder and GetCssFolder.
            FreeTextBox1.EnableHtmlMode = false;
            FreeTextBox1.SupportFolder = GetSupportFolder();
            FreeTextBox1.DesignModeCss = GetCssFolder();
            // explanation:
            // for validation purposes we should make sure that we have ANY input and not only some whitespaces
            if (Request.Browser.Browser.IndexOf("Firefox", StringComparison.OrdinalIgnoreCase) >= 0 && string.IsNullOrEmpty(FreeTextBox1.Text))
                FreeTextBox1.Text = "&nbsp;";
            else if (string.IsNullOrEmpty(FreeTextBox1.Text))
            {
                FreeTextBox1.Text = " ";
            }
            #endregion 4

            #region  ---GRID --- 5. Fill Grid (after selecting category)
            // The grid is bound on every request, including postbacks, before any click handler of
            // this request runs.
            LoadGrid();

            #endregion 5
        }

        /// <summary>
        /// Applies labels from CULabelling to the form, the delete dialog, the buttons and the grid
        /// headers. The fixed column indexes here are the ones FillGUIFields and LoadGrid use, so
        /// reordering the grid columns needs changes in all three places.
        /// </summary>
        private void Labelling()
        {
            // Title of Page
            TitleLabel.InnerText = CULabelling.getString("CategoriesLabel");

            // Title of form part
            TitlePartLabel.InnerText = CULabelling.getString("CategoriesLabel");

            //labelling of all  labels
            lblNumber.InnerText = CULabelling.getString("NumberLabel");
            lblNotation.InnerText = CULabelling.getString("NotationLabel");
            lblStatus.InnerText = CULabelling.getString("StatusLabel");
            lblDeleteQuestion.InnerHtml = CULabelling.getString("DeleteQuestionMessage");
            DeleteTitleLabel.InnerText = CULabelling.getString("DeleteButton");
            lblParentID.InnerHtml = CULabelling.getString("ParentCategorieLabel");

            // For SMS module
            SMSRecipientLabel.InnerText = CULabelling.getString("SMSRecipientLabel");
            SMSSenderLabel.InnerText = CULabelling.getString("SMSSenderLabel");
            SMSCodeLabel.InnerText = CULabelling.getString("SMSCodeLabel");

            lblIndLanguage.InnerText = CULabelling.getString("IndividualLanguageLabel");
            lblPosition.InnerText = CULabelling.getString("PositionLabel");

            lblShowText.InnerText = CULabelling.getString("ShowTextLabel");

            //adjust the detail text label
            lblText.InnerText = CULabelling.getString("DetailTextLabel");

            // Label for the categories
            lblCategoryLang.Text = CULabelling.getString("CategoryLanguagesLabel");

            // buttons on button bar
            butDelete.Text = CULabelling.getString("DeleteButton");
            butClear.Text = CULabelling.getString("ClearButton");
            butSave.Text = CULabelling.getString("SaveButton");

            // Text of both buttons
            this.butNoDelete.Text = CULabelling.getString("NoButton");
            this.butYesDelete.Text = CULabelling.getString("YesButton");

            //Change de column headers
            TableGrid.Columns[0].HeaderText = "";
            TableGrid.Columns[1].HeaderText = CULabelling.getString("NumberLabel");
            TableGrid.Columns[2].HeaderText = CULabelling.getString("NameLabel");
            TableGrid.Columns[3].HeaderText = CULabelling.getString("CategoryLanguagesLabel");
            TableGrid.Columns[4].HeaderText = CULabelling.getString("IndividualLanguageLabel");
            TableGrid.Columns[5].HeaderText = CULabelling.getString("StatusLabel");
            TableGrid.Columns[6].HeaderText = CULabelling.getString("ParentCategorieLabel");
            // Columns 7 to 12 keep their headers from the markup; 9 to 11 are the SMS columns that
            // LoadGrid hides.
            TableGrid.Columns[13].HeaderText = CULabelling.getString("ShowTextLabel");
            TableGrid.Columns[14].HeaderText = CULabelling.getString("PositionLabel");
        }

        /// <summary>
        /// Fills the parent drop-down with the category's topics in the UI language, sorted by name
        /// with leading spaces ignored, and leaves out topicsID so a topic cannot be its own
        /// parent. A None entry with value "0" is inserted at the top after binding. It is
        /// therefore the default selection and the value Save_Click sends when no parent is chosen.
        /// </summary>
        private void fillParentID(string topicsID)
        {
            // Get the categories
            string Sql = @"SELECT NL_CATEGORIES_TOPICS.fk_topics_id AS ID, ltrim(NL_TOPICS.topics) AS Name 
             FROM NL_CATEGORIES_TOPICS INNER JOIN NL_TOPICS ON NL_CATEGORIES_TOPICS.fk_topics_id = NL_TOPICS.topics_id 
             WHERE (NL_CATEGORIES_TOPICS.fk_categories_id = @Category) AND (NL_TOPICS.fk_language_id = @MaskLanguage) 
             AND NOT(NL_TOPICS.topics_id = @topicsID) 
             ORDER BY ltrim(NL_TOPICS.topics) ASC";
            SqlParameter[] param = new SqlParameter[3];
            param[0] = new SqlParameter("@Category", SqlDbType.Int);
            // A missing category is sent as 0, so the query then returns no topics unless a
            // category with id 0 exists.
            param[0].Value = (string.IsNullOrEmpty(Category) ? "0" : Category);
            param[1] = new SqlParameter("@MaskLanguage", SqlDbType.Int);
            param[1].Value = MaskLanguage;
            param[2] = new SqlParameter("@topicsID", SqlDbType.Int);
            param[2].Value = topicsID;
            ddlParentID.DataSource = DB.GetDataset(Sql, param);
            ddlParentID.DataTextField = "Name";
            ddlParentID.DataValueField = "ID";
            ddlParentID.DataBind();
            ddlParentID.Items.Insert(0, new ListItem(CULabelling.getString("NoneLabel"), "0"));
        }

        /// <summary>
        /// Lists the category's topics in the content language through
        /// udsp_NL_ListTopicsAdmin_Extended and binds them with ID as the data key.
        /// TableGrid_ItemDataBound fires during DataBind and fills the SMS literals of each row.
        /// </summary>
        private void LoadGrid()
        {
            SqlParameter[] param = new SqlParameter[2];
            param[0] = new SqlParameter("@categories_id", SqlDbType.Int);
            param[0].Value = (string.IsNullOrEmpty(Category) ? "0" : Category);

            param[1] = new SqlParameter("@fk_language_id", SqlDbType.Int);
            param[1].Value = Language;

            DSTable = DB.GetDatasetSP("udsp_NL_ListTopicsAdmin_Extended", param);
            // Hides the three SMS columns when the SMS setting is not "1"; FillGUIFields checks
            // column 9's visibility to decide whether to load the SMS checkboxes.
            if (Renmenex.ContentUpdate.Utility.GetSettingValue("SMS") != "1")
            {
                TableGrid.Columns[9].Visible = false;
                TableGrid.Columns[10].Visible = false;
                TableGrid.Columns[11].Visible = false;
            }
            TableGrid.DataSource = DSTable;
            TableGrid.DataKeyField = "ID";
            TableGrid.DataBind();
            TableGrid.Visible = true;
        }

        /// <summary>
        /// Saves the form as a topic of the current category in the content language, then stores
        /// the language selection and rebinds the grid. The SMS setting chooses the procedure and
        /// its fields. Without SMS, the text, individual-language flag, show-text flag and position
        /// are sent to udsp_CU_Save_Topic. With SMS, the three SMS fields go to NL_SaveTopicSMS
        /// instead.
        /// </summary>
        protected void Save_Click(object sender, System.EventArgs e)
        {
            if (Renmenex.ContentUpdate.Utility.GetSettingValue("SMS") != "1")
            {
                SqlParameter[] param = new SqlParameter[10];
                string sTopicID = txt_Nr.InnerText;
                char[] CharactersToTrim = { '\r', '\n', '\t', ' ' };
                bool fNew = false;
                // A number that is empty after trimming line breaks, tabs and spaces marks a new
                // topic.
                if (sTopicID.Trim(CharactersToTrim) == "")
                {
                    // Fill the control with a generitaed id (max retrieved from db + 1)
                    sTopicID = DB.GetScalar("Select max(topics_id)+1 From NL_TOPICS ").ToString();
                    // An empty result string is treated as an empty table, and numbering starts at
                    // 1.
                    if (sTopicID == "")// no items in table yet...
                    {
                        sTopicID = "1";
                    }
                    fNew = true;
                }
                param[0] = new SqlParameter("@categories_id", SqlDbType.Int);
                // int.Parse throws on a non-numeric Category or Language here, unlike the SMS
                // branch, which passes the strings as they are.
                param[0].Value = int.Parse((string.IsNullOrEmpty(Category) ? "0" : Category));
                param[1] = new SqlParameter("@topics_id", SqlDbType.Int);
                param[1].Value = int.Parse(sTopicID);

                param[2] = new SqlParameter("@name", SqlDbType.NVarChar, 500);
                param[2].Value = txt_name.Text;
                param[3] = new SqlParameter("@status", SqlDbType.Int);
                param[3].Value = ddl_status.SelectedItem.Value;
                param[4] = new SqlParameter("@fk_language_id", SqlDbType.Int);
                param[4].Value = int.Parse(Language);
                param[5] = new SqlParameter("@parent_topics_id", SqlDbType.Int);
                // The parent is the selected drop-down value, "0" when None is chosen.
                param[5].Value = int.Parse(ddlParentID.SelectedItem.Value);
                param[6] = new SqlParameter("@text", SqlDbType.NText);

                // The load step seeds an empty editor with " " or "&nbsp;", so both are stripped
                // before saving. Example: "&nbsp;Hello" is saved as "Hello".
                string txt = FreeTextBox1.Text.TrimStart(' ');
                //trim off the inital &nbsp; (if exists)
                if (txt.IndexOf("&nbsp;") == 0) txt = txt.Substring(6);

                param[6].Value = txt;

                param[7] = new SqlParameter("@individualLanguage", SqlDbType.Bit);
                param[7].Value = chkIndLanguage.Checked;

                param[8] = new SqlParameter("@ShowText", SqlDbType.Bit);
                param[8].Value = chkShowText.Checked;

                int position = 1;
                // int.TryParse sets position to 0 when the text is not a number, replacing the
                // initial 1. So an empty or invalid entry is saved as 0, while "5" is saved as 5.
                int.TryParse(txtPosition.Text, out position);
                param[9] = new SqlParameter("@position", SqlDbType.Int);
                param[9].Value = position;

                DB.Execute("udsp_CU_Save_Topic", param);
                // Only a new topic writes its id back and enables delete; an edited topic already
                // shows its number.
                if (fNew)
                {
                    txt_Nr.InnerText = sTopicID;
                    butDelete.Enabled = true;
                }
            }
            else
            {
                SqlParameter[] param = new SqlParameter[9];
                string sTopicID = txt_Nr.InnerText;
                // In this branch only an exactly empty string marks a new topic; no trimming is
                // done.
                if (sTopicID == "")
                {
                    // Fill the control with a generated id (max retrieved from db + 1)
                    sTopicID = DB.GetScalar("Select max(fk_topics_id)+1 From NL_CATEGORIES_TOPICS ").ToString();
                    if (sTopicID == "")// no items in table yet...
                    {
                        sTopicID = "1";
                    }
                }
                param[0] = new SqlParameter("@categories_id", SqlDbType.Int);
                param[0].Value = (string.IsNullOrEmpty(Category) ? "0" : Category);

                param[1] = new SqlParameter("@topics_id", SqlDbType.Int);
                param[1].Value = sTopicID;

                param[2] = new SqlParameter("@name", SqlDbType.NVarChar, 500);
                param[2].Value = txt_name.Text;
                param[3] = new SqlParameter("@status", SqlDbType.Int);
                param[3].Value = ddl_status.SelectedItem.Value;
                param[4] = new SqlParameter("@fk_language_id", SqlDbType.Int);
                param[4].Value = Language;
                param[5] = new SqlParameter("@parent_topics_id", SqlDbType.Int);
                param[5].Value = ddlParentID.SelectedItem.Value;

                param[6] = new SqlParameter("@smssender", SqlDbType.Bit);
                param[6].Value = smssenderbox.Checked;
                param[7] = new SqlParameter("@smsrecipient", SqlDbType.Bit);
                param[7].Value = smsrecipientbox.Checked;
                param[8] = new SqlParameter("@smscode", SqlDbType.VarChar, 4);
                param[8].Value = smscodebox.Text;
                DB.ExecuteNonQuerySP("NL_SaveTopicSMS", param);
                // The id is written back on every save in this branch, new or not, but the delete
                // button is not enabled here.
                txt_Nr.InnerText = sTopicID;
            }

            // This runs after the topic is saved. For a new topic, both branches have already
            // written the id to txt_Nr, so the language rows attach to it.
            SaveCheckList();
            LoadGrid();
        }

        /// <summary>
        /// Loads one grid row into the form. Number, name, status, show-text and position come from
        /// the row's cells. The detail text, parent and individual-language flag are read from
        /// NL_TOPICS. The topic id in cell 1 drives both queries and becomes the txt_Nr value that
        /// later saves and deletes use.
        /// </summary>
        private void FillGUIFields(DataGridItem dataRow)
        {
            string topics_id = dataRow.Cells[1].Text;
            //The number
            string sql = "Select text, parent_topics_id from NL_TOPICS where topics_id = @topics_id and fk_language_id = @fk_language_id";
            SqlParameter[] param = new SqlParameter[2];
            param[0] = new SqlParameter("@topics_id", SqlDbType.Int);
            param[0].Value = topics_id;
            param[1] = new SqlParameter("@fk_language_id", SqlDbType.Int);
            param[1].Value = Language;
            DataSet dsData = DB.GetDataset(sql, param);

            // This MUST be called before setting the freetextbox text...
            this.liShowText.Visible = this.pnlWysiwyg.Visible = this.CategoryEditText;

            // With no row for this topic in the content language, the editor is emptied.
            if (0 < dsData.Tables[0].Rows.Count)
            {
                string text = dsData.Tables[0].Rows[0]["text"].ToString();
                FreeTextBox1.Text = text;
            }
            else
            {
                FreeTextBox1.Text = "";
            }

            txt_Nr.InnerText = dataRow.Cells[1].Text;
            // The DataGrid renders an empty cell as "&nbsp;", so it is turned back into a space or
            // an empty string.
            txt_name.Text = dataRow.Cells[2].Text.Replace("&nbsp;", " ");
            // Setting SelectedIndex to -1 clears the current choice first, since a DropDownList
            // cannot render with two items selected. The cell value must be "0" or "1", because
            // FindByValue returns null for anything else.
            ddl_status.SelectedIndex = -1;
            ddl_status.Items.FindByValue(dataRow.Cells[5].Text).Selected = true;
            // The show-text cell may hold "1" or a boolean rendered as "True"; both count as
            // checked.
            chkShowText.Checked = dataRow.Cells[13].Text.Equals("1") || dataRow.Cells[13].Text.Equals("true", StringComparison.OrdinalIgnoreCase);
            txtPosition.Text = dataRow.Cells[14].Text.Replace("&nbsp;", "");

            // fillParentID rebuilds the parent list without this topic, and the stored parent is
            // selected only if it is still in the list. When the topic has no row in the content
            // language, Rows[0] throws, the catch swallows it and None stays selected.
            try
            {
                fillParentID(dataRow.Cells[1].Text);
                string p = dsData.Tables[0].Rows[0]["parent_topics_id"].ToString();
                if (!string.IsNullOrEmpty(p) && ddlParentID.Items.FindByValue(p) != null)
                {
                    ddlParentID.Items.FindByValue(p).Selected = true;
                }
            }
            catch { }

            // Delete becomes available once a topic is loaded into the form.
            butDelete.Enabled = true;

            // Column 9 is visible only when SMS is on. Its Literal holds "Ja" or "Nein" as written
            // by TableGrid_ItemDataBound, so each checkbox is set by searching that text for "Ja".
            if (TableGrid.Columns[9].Visible)
            {
                if (((Literal)dataRow.Cells[9].Controls[0]).Text.IndexOf("Ja") > -1)
                {
                    smssenderbox.Checked = true;
                }
                else
                {
                    smssenderbox.Checked = false;
                }
                if (((Literal)dataRow.Cells[10].Controls[0]).Text.IndexOf("Ja") > -1)
                {
                    smsrecipientbox.Checked = true;
                }
                else
                {
                    smsrecipientbox.Checked = false;
                }
                // The code cell's Literal text is copied unchanged into the code box.
                smscodebox.Text = ((Literal)dataRow.Cells[11].Controls[0]).Text;
            }
            //'individual language'
            bool flag = false;
            // The flag is read from the first NL_TOPICS row of this topic in any language, not
            // only the content language. ISNULL maps null to "0", which bool.TryParse rejects, so
            // null means unchecked. A query exception also leaves the flag false.
            try
            {
                string sql2 = "select top 1 ISNULL(individualLanguage, '0') from NL_TOPICS where topics_id = @topics_id";
                SqlParameter[] param2 = new SqlParameter[1];
                param2[0] = new SqlParameter("@topics_id", SqlDbType.Int);
                param2[0].Value = topics_id;
                string retval = DB.ExecuteScalar(sql2, param2);
                bool.TryParse(retval, out flag);
            }
            catch (Exception ex)
            {
                string error = ex.Message;
            }
            this.chkIndLanguage.Checked = flag;

        }

        /// <summary>
        /// Checks the languages a topic is offered in. All items are cleared first. Then each row
        /// from TA_MultiLangActs.GetCategoryLanguagesSet whose status is "True" checks the item
        /// with the same language id. A non-numeric number cell leaves every language unchecked.
        /// </summary>
        private void FillCheckList(DataGridItem dataRow)
        {
            int topics_id;
            string topicsID = dataRow.Cells[1].Text;

            foreach (ListItem i in chkListLanguages.Items)
            {
                i.Selected = false;
            }

            if (int.TryParse(topicsID, out topics_id))
            {
                DataTable dtLanguages = TA_MultiLangActs.GetCategoryLanguagesSet(topics_id, 3);

                if (dtLanguages.Rows.Count > 0)
                {
                    foreach (DataRow r in dtLanguages.Rows)
                    {
                        foreach (ListItem i in chkListLanguages.Items)
                        {
                            // status must compare as the exact text "True"; a value of "1" or
                            // "true" does not check the item.
                            if (r["status"].ToString() == "True" && r["_CUB_LANGUAGES_ID"].ToString() == i.Value)
                            {
                                i.Selected = true;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Stores the language selection for the topic in txt_Nr, which Save_Click has already set.
        /// It makes one call per listed language and passes "true" or "false" in lower case, so
        /// unchecked languages are saved explicitly too. Nothing is saved when the
        /// individual-language box is unchecked.
        /// </summary>
        private void SaveCheckList()
        {

            string sTopicID = txt_Nr.InnerText;
            char[] CharactersToTrim = { '\r', '\n', '\t', ' ' };
            // The fallback id below is used only when txt_Nr is still empty; it follows the SMS
            // branch's numbering from NL_CATEGORIES_TOPICS.
            if (sTopicID.Trim(CharactersToTrim) == "")
            {
                // Fill the control with a generated id (max retrieved from db + 1)
                sTopicID = DB.GetScalar("Select max(fk_topics_id)+1 From NL_CATEGORIES_TOPICS ").ToString();
                if (sTopicID == "")// no items in table yet...
                {
                    sTopicID = "1";
                }
            }

            int iTopicID = int.Parse(sTopicID);

            if (chkIndLanguage.Checked)
            {
                foreach (ListItem i in chkListLanguages.Items)
                {
                    int iLangID = int.Parse(i.Value);
                    TA_MultiLangActs.SaveLanguageSelection(iTopicID, iLangID, i.Selected.ToString().ToLower());
                }
            }
        }

        /// <summary>
        /// Removes the stored language selection of the topic in txt_Nr; nothing happens when the
        /// number is empty or not an integer.
        /// </summary>
        private void DeleteCheckList()
        {
            int iTopicID;
            if (int.TryParse((txt_Nr.InnerText), out iTopicID))
            {
                TA_MultiLangActs.DeleteLanguageSelection(iTopicID);
            }
        }

        // Event comes from buttons only!!!!!
        private void TableGrid_EditCommand(object source, DataGridCommandEventArgs e)
        {
            // Fills the form and then the language checkboxes from the clicked row; both read the
            // topic id from cell 1 of that row.
            FillGUIFields(e.Item);
            FillCheckList(e.Item);
        }

        /// <summary>
        /// Delete only shows the confirmation panel. Page_Load hides the panel again on every
        /// request, so it is visible only in the response to this click and closes after either
        /// answer.
        /// </summary>
        protected void Delete_Click(object sender, System.EventArgs e)
        {
            Question.Visible = true;

        }

        /// <summary>
        /// Deletes in two steps: first the language selection, then the row in nl_categories_topics
        /// that links the topic to the current category. This SQL does not touch the NL_TOPICS
        /// rows. On success the browser goes to the active tab link, which reloads the category
        /// with an empty form; any exception shows the delete error label instead.
        /// </summary>
        protected void YesDelete_Click(object sender, System.EventArgs e)
        {
            try
            {
                //Delete the language link
                DeleteCheckList();

                //Delete the topic record from the db
                SqlParameter[] param = new SqlParameter[2];
                param[0] = new SqlParameter("@fk_topics_id", SqlDbType.Int);
                param[0].Value = Utility.ToInt32(txt_Nr.InnerText, -1);
                param[1] = new SqlParameter("@fk_categories_id", SqlDbType.Int);
                param[1].Value = Utility.ToInt32(Category, -1);

                //Build the query string
                string sql = "DELETE FROM nl_categories_topics " + "WHERE fk_topics_id = @fk_topics_id AND fk_categories_id = @fk_categories_id";

                //Execute the sql text
                DB.ExecuteNonQuery(sql, param);

                Response.Redirect("Address/" + this.TabBar1.ActiveLink);
            }
            catch
            {
                lblError.InnerHtml = CULabelling.getString("DeleteErrorMessage");
            }
        }

        /// <summary>
        /// Clearing redirects to the active tab, so the form comes back empty from a fresh first
        /// load instead of being reset field by field.
        /// </summary>
        protected void Clear_Click(object sender, System.EventArgs e)
        {
            Response.Redirect("Address/" + this.TabBar1.ActiveLink);
        }

        protected void butNoDelete_Click(object sender, System.EventArgs e)
        {
            // Closing the question panel keeps the loaded form as it is.
            Question.Visible = false;
        }
        /// <summary>
        /// Runs for each grid row during LoadGrid's DataBind, but acts only on data rows and only
        /// while column 8 is visible. It turns smssender and smsrecipient into the "Ja" or "Nein"
        /// texts that FillGUIFields later reads back, and copies smscode as it is.
        /// </summary>
        protected void TableGrid_ItemDataBound(object sender, DataGridItemEventArgs e)
        {
            if ((e.Item.ItemType == ListItemType.Item) || (e.Item.ItemType == ListItemType.AlternatingItem))
            {
                if (TableGrid.Columns[8].Visible)
                {
                    Literal rbSender = (Literal)e.Item.FindControl("SenderLiteral");
                    Literal rbRecipient = (Literal)e.Item.FindControl("RecipientLiteral");
                    Literal rbCode = (Literal)e.Item.FindControl("CodeLiteral");

                    DataRowView row = (DataRowView)e.Item.DataItem;
                    Boolean smsSender = false;
                    Boolean recipient = false;
                    string code = "";
                    // Values that do not parse as a boolean, such as a null rendered as an empty
                    // string, count as false.
                    bool.TryParse(row["smssender"].ToString(), out smsSender);
                    bool.TryParse(row["smsrecipient"].ToString(), out recipient);
                    code = row["smscode"].ToString();

                    if (smsSender)
                    {
                        rbSender.Text = "Ja";
                    }
                    else
                    {
                        rbSender.Text = "Nein";
                    }
                    if (recipient)
                    {
                        rbRecipient.Text = "Ja";
                    }
                    else
                    {
                        rbRecipient.Text = "Nein";
                    }
                    rbCode.Text = code;
                }
            }
        }

        protected string GetSupportFolder()
        {
            string supportFolder = "{0}{1}{2}img/wysiwyg10/";
            string proto = "";
            if (Request.Url.Scheme == Uri.UriSchemeHttp)
            {
                proto = "http://";
            }
            else if (Request.Url.Scheme == Uri.UriSchemeHttps)
            {
                proto = "https://";
            }

            string port = "";
            // The port is added only when it differs from the scheme's default, so port 443 over
            // https adds nothing.
            if (!Request.Url.IsDefaultPort)
            {
                port = ":" + Request.Url.Port.ToString();
            }

            string domain = Request.Url.Host + port;

            // If the page path does not contain that segment, nothing is removed and the folder is
            // appended to the full lower-cased path.
            string url = this.Page.Request.Path.ToLower().Replace("address/topicadmin.aspx", "");

            supportFolder = string.Format(supportFolder, proto, domain, url);

            return supportFolder;
        }

        protected string GetCssFolder()
        {
            string cssFolder = "{0}{1}{2}css/wysiwyg10.css";
            string proto = "";
            if (Request.Url.Scheme == Uri.UriSchemeHttp)
            {
                proto = "http://";
            }
            else if (Request.Url.Scheme == Uri.UriSchemeHttps)
            {
                proto = "https://";
            }

            string port = "";
            if (!Request.Url.IsDefaultPort)
            {
                port = ":" + Request.Url.Port.ToString();
            }

            string domain = Request.Url.Host + port;

            string url = this.Page.Request.Path.ToLower().Replace("address/topicadmin.aspx", "");

            cssFolder = string.Format(cssFolder, proto, domain, url);

            return cssFolder;
        }
    }
}
