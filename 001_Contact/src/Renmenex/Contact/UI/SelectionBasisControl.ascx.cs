/*
 * Edits one newsletter selection definition: its name, an active flag, and three checkbox lists of
 * address fields, category/topic pairs and template/outbox pairs. On the first request, Page_Load
 * reads the definition id and admin mode from the query string into view state. It then loads the
 * definition and binds the three repeaters from stored procedures. Each ItemDataBound handler
 * writes the row's ids into its checkbox Value, and the save methods later parse those Values
 * back. Saving inserts or updates the definition, then stores the state of every checkbox.
 * Deleting goes through a confirmation panel and stops when the definition is found to be used in
 * a template.
 */
using System;

using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

namespace Renmenex.Contact.UI
{
    public class SelectionBasisControl : System.Web.UI.UserControl
    {
        //language / selection
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// Language from the "lang" query value, or 0 when it is missing or not a number. It goes
        /// to the stored procedures and redirect URLs, while the labels use the UI language.
        /// </summary>
        protected int MaskLanguage;
        protected string DeleteMessage;

        protected HtmlGenericControl lblMessage;
        protected HtmlGenericControl FieldSetLegend;
        protected HtmlInputText txtDefinitionID;
        protected HtmlInputCheckBox chkStatus;
        protected HtmlGenericControl lblActive;
        protected HtmlGenericControl lblDefinitionName;
        protected HtmlInputText txtDefinitionName;
        protected CustomValidator custDefinitionName;
        protected Button btnSave;
        protected Button btnCancel;
        protected Button btnDelete;
        protected Panel pnlAddressField;
        protected HtmlGenericControl h2AddressField;
        protected HtmlGenericControl lblSelectAllFields;
        protected Repeater repAddressField;
        protected Panel pnlCategoryField;
        protected HtmlGenericControl h2CategoryField;
        protected HtmlGenericControl lblSelectAllDimensions;
        protected Repeater repCategories;
        protected Panel pnlNewsletterOutbox;
        protected HtmlGenericControl h2NewsletterOutbox;
        protected HtmlGenericControl lblSelectAllOutboxes;
        protected Repeater repOutboxes;
        protected Panel pnlQuestion;
        protected HtmlGenericControl spnDeleteTitleLabel;
        protected ImageButton imgClose;
        protected HtmlGenericControl lblDeleteQuestion;
        protected Button btnYesDelete;
        protected Button btnNoDelete;

        #region variable

        /// <summary>
        /// Kept in view state so the id survives postbacks. The getter returns 0 when nothing is
        /// stored, so it never yields null and callers read .Value directly.
        /// </summary>
        private int? Definition_ID
        {
            get
            {
                object l_obj = ViewState["SFD_Definition_ID"];
                return l_obj != null ? Convert.ToInt32(l_obj) : 0;
            }
            set
            {
                ViewState["SFD_Definition_ID"] = value;
            }
        }

        /// <summary>
        /// False unless Page_Load found isAdminMode=1 on the first request. It is kept in view
        /// state so the button handlers can read it on postbacks.
        /// </summary>
        private Boolean IsAdminMode
        {
            get
            {
                object l_obj = ViewState["SFD_IsAdminMode"];
                return l_obj != null ? Convert.ToBoolean(l_obj) : false;
            }
            set
            {
                ViewState["SFD_IsAdminMode"] = value;
            }
        }

        #endregion

        /// <summary>
        /// Runs on every request, before any button handler. The generic delete question set here
        /// is replaced by a name-specific one in btnDelete_Click.
        /// </summary>
        private void Labelling()
        {
            FieldSetLegend.InnerText = CULabelling.getString("BaseSchemaDefinitionsNewsletterSelectionsLabel");
            lblActive.InnerText = CULabelling.getString("ActiveLabel") + "?";
            lblDefinitionName.InnerText = CULabelling.getString("SelectionNameLabel");
            h2AddressField.InnerText = CULabelling.getString("AddressFieldDefinitionLabel");
            lblSelectAllFields.InnerText = CULabelling.getString("SelectAllFieldsLabel");
            h2CategoryField.InnerText = CULabelling.getString("CategoryFieldDefinitionLabel");
            lblSelectAllDimensions.InnerText = CULabelling.getString("SelectAllDimensionsLabel");
            h2NewsletterOutbox.InnerText = CULabelling.getString("NewsletterOutboxTemplateDefinitionLabel");
            lblSelectAllOutboxes.InnerText = CULabelling.getString("SelectAllOutboxesLabel");
            btnSave.Text = CULabelling.getString("SaveButton");
            btnCancel.Text = CULabelling.getString("CancelButton");
            btnDelete.Text = CULabelling.getString("DeleteButton");
            DeleteMessage = CULabelling.getString("DeleteQuestionMessage");
            //delete question
            btnNoDelete.Text = CULabelling.getString("NoButton");
            btnYesDelete.Text = CULabelling.getString("YesButton");
            spnDeleteTitleLabel.InnerText = CULabelling.getString("DeleteButton");
            lblDeleteQuestion.InnerHtml = CULabelling.getString("DeleteQuestionMessage");
        }

        #region function

        /// <summary>
        /// Passes the definition id, MaskLanguage and UtilCommon's default language to the
        /// procedure. Each returned row must have the nl_selectionfield_id, checked and name
        /// columns that repAddressField_ItemDataBound reads.
        /// </summary>
        private void LoadAddressFields()
        {
            SqlParameter[] l_params = new SqlParameter[3];

            SqlParameter l_param = new SqlParameter("@nl_selection_definition_id", SqlDbType.Int);
            l_param.Value = Definition_ID.Value; l_params[0] = l_param;

            l_param = new SqlParameter("@fk_CUB_Language_id", SqlDbType.Int);
            l_param.Value = MaskLanguage; l_params[1] = l_param;

            l_param = new SqlParameter("@defaultLanguage", SqlDbType.Int);
            l_param.Value = ContentUpdate.UtilCommon.GetDefaultLanguage(); l_params[2] = l_param;

            DataSet l_ds = DB.GetDataset("Exec udsp_NL_GetSelectionFieldName @nl_selection_definition_id, @fk_CUB_Language_id, @defaultLanguage", l_params);
            repAddressField.DataSource = l_ds;
            repAddressField.DataBind();
        }

        /// <summary>
        /// Rows must supply categories_id, categories_topic_id, checked and title for
        /// repCategories_ItemDataBound.
        /// </summary>
        private void LoadCategoryFields()
        {
            SqlParameter[] l_params = new SqlParameter[3];

            SqlParameter l_param = new SqlParameter("@nl_selection_definition_id", SqlDbType.Int);
            l_param.Value = Definition_ID.Value; l_params[0] = l_param;

            l_param = new SqlParameter("@fk_language_id", SqlDbType.Int);
            l_param.Value = MaskLanguage; l_params[1] = l_param;

            l_param = new SqlParameter("@defaultLanguage", SqlDbType.Int);
            l_param.Value = ContentUpdate.UtilCommon.GetDefaultLanguage(); l_params[2] = l_param;

            DataSet l_ds = DB.GetDataset("Exec udsp_NL_Get_Categories_Topics @nl_selection_definition_id, @fk_language_id, @defaultLanguage", l_params);
            repCategories.DataSource = l_ds;
            repCategories.DataBind();
        }

        private void LoadOutboxes()
        {
            SqlParameter[] l_params = new SqlParameter[3];

            SqlParameter l_param = new SqlParameter("@nl_selection_definition", SqlDbType.Int);
            l_param.Value = Definition_ID.Value; l_params[0] = l_param;

            l_param = new SqlParameter("@language_id", SqlDbType.Int);
            l_param.Value = MaskLanguage; l_params[1] = l_param;

            l_param = new SqlParameter("@defaultLanguage", SqlDbType.Int);
            l_param.Value = ContentUpdate.UtilCommon.GetDefaultLanguage(); l_params[2] = l_param;

            DataSet l_ds = DB.GetDataset("Exec udsp_CU_GetAllOutboxes @nl_selection_definition, @language_id, @defaultLanguage", l_params);
            repOutboxes.DataSource = l_ds;
            repOutboxes.DataBind();
        }

        /// <summary>
        /// Called only on the first request. On postbacks the repeater items, with their checkbox
        /// values and states, come back from view state, and that is what the save methods iterate
        /// over.
        /// </summary>
        private void LoadDefinitionDetails()
        {
            LoadAddressFields();

            LoadCategoryFields();

            LoadOutboxes();
        }

        /// <summary>
        /// Fills the name and flag only when the first table has a row; for a new definition (id 0)
        /// they stay empty. Status goes through Boolean.TryParse, so "True" checks the box, while a
        /// stored "1" fails to parse and leaves it unchecked.
        /// </summary>
        private void LoadDefinitionInfo()
        {
            DataSet l_ds = NL_SelectionDefinition.LoadDefinition(Definition_ID.Value, MaskLanguage);
            if (l_ds != null && l_ds.Tables[0].Rows.Count > 0)
            {
                txtDefinitionName.Value = l_ds.Tables[0].Rows[0]["definition_name"].ToString();

                Boolean l_Status = false;
                Boolean.TryParse(l_ds.Tables[0].Rows[0]["status"].ToString(), out l_Status);
                chkStatus.Checked = l_Status;
            }
            // Shows the id in every case, so a new definition shows 0 until it is saved.
            txtDefinitionID.Value = Definition_ID.Value.ToString();
        }

        /// <summary>
        /// Saves one record per row, checked or not, so unchecking is stored too. A Value that is
        /// not a number is saved as field id 0.
        /// </summary>
        private void SaveDefinitionDetailByAddresses()
        {
            HtmlInputCheckBox l_chk = null;

            int l_id;
            for (int i = 0; i < repAddressField.Items.Count; i++)
            {
                l_chk = (HtmlInputCheckBox)repAddressField.Items[i].FindControl("chkField");
                l_id = 0;
                Int32.TryParse(l_chk.Value, out l_id);

                NL_SelectionDefinition.SaveDefinitionDetailByAddress(Definition_ID.Value, l_id, l_chk.Checked);
            }
        }

        /// <summary>
        /// Each Value has the form "category|topic" written by repCategories_ItemDataBound. For
        /// example, "5|0" is the header row of category 5, and "5|12" is topic 12 within it. A
        /// Value without '|' would make l_ids[1] throw.
        /// </summary>
        private void SaveDefinitionDetailByCategories()
        {
            HtmlInputCheckBox l_chk = null;

            int l_category_id, l_topic_id;
            for (int i = 0; i < repCategories.Items.Count; i++)
            {
                l_chk = (HtmlInputCheckBox)repCategories.Items[i].FindControl("chkId");

                // Header rows are saved as well, with topic 0.
                string[] l_ids = l_chk.Value.Split('|');

                l_category_id = 0;
                l_topic_id = 0;
                Int32.TryParse(l_ids[0], out l_category_id);
                Int32.TryParse(l_ids[1], out l_topic_id);

                NL_SelectionDefinition.SaveDefinitionDetailByCategories(Definition_ID.Value, l_category_id, l_topic_id, l_chk.Checked);
            }
        }

        /// <summary>
        /// Each Value has the form "template|outbox" written by repOutboxes_ItemDataBound. For
        /// example, "7|3" saves outbox 3, and "7|0" is the template row and is not saved.
        /// </summary>
        private void SaveDefinitionDetailByNewsletters()
        {

            HtmlInputCheckBox l_chk = null;

            int l_Template_ID, l_Outbox_ID;
            for (int i = 0; i < repOutboxes.Items.Count; i++)
            {
                l_chk = (HtmlInputCheckBox)repOutboxes.Items[i].FindControl("chkOutboxId");

                string[] l_TemplateOutboxIds = l_chk.Value.Split('|');

                l_Template_ID = 0;
                l_Outbox_ID = 0;
                Int32.TryParse(l_TemplateOutboxIds[0], out l_Template_ID);
                Int32.TryParse(l_TemplateOutboxIds[1], out l_Outbox_ID);

                if (l_Outbox_ID > 0) //With outbox = 0 it is template, no newsletter
                    NL_SelectionDefinition.SaveDefinitionDetailByNewsletter(Definition_ID.Value, l_Outbox_ID, l_chk.Checked);
            }
        }

        #endregion

        #region method

        /// <summary>
        /// Reads the "defaultLanguage" setting, with 0 passed as the fallback. This differs from
        /// the UtilCommon.GetDefaultLanguage call used by the load methods.
        /// </summary>
        private int? GetDefaultLanguage()
        {
            return Utility.ToInt32(ContentUpdate.Utility.GetSettingValue("defaultLanguage"), 0);
        }

        private void UpdateDefinition()
        {
            string l_DefinitionName = txtDefinitionName.Value.Trim();

            // The name is trimmed. The validator has already rejected a blank one.
            NL_SelectionDefinition.UpdateDefinition(Definition_ID.Value, l_DefinitionName, chkStatus.Checked, MaskLanguage);
        }

        private void InsertDefinition()
        {
            string l_DefinitionName = txtDefinitionName.Value.Trim();
            int? defaultLanguage = GetDefaultLanguage();

            // Storing the new id in view state lets the detail saves that follow in the same
            // click, and any later postback, use it instead of 0.
            Definition_ID = NL_SelectionDefinition.InsertDefinition(l_DefinitionName, chkStatus.Checked, MaskLanguage, defaultLanguage.Value);
        }

        #endregion

        #region Control Events



        /// <summary>
        /// Order matters. Labels and the hidden confirmation panel are set on every request, while
        /// data loading and button visibility happen only on the first request.
        /// </summary>
        protected void Page_Load(object sender, System.EventArgs e)
        {
            lblMessage.InnerText = "";
            try
            {
                // Convert.ToInt32 returns 0 for a missing (null) value. Non-numeric text throws
                // and is caught.
                MaskLanguage = Convert.ToInt32(Page.Request.QueryString["lang"]);
            }
            catch
            {
                MaskLanguage = 0;
            }
            //language
            int l_language_Id = 0;
            try
            {
                // Labels follow the UI language of the identity, not MaskLanguage. If it cannot be
                // read, they use language 0.
                l_language_Id = ContentUpdate.Identity.UILanguageId;

            }
            catch
            {
                l_language_Id = 0;
            }

            CULabelling = new Renmenex.Labelling.Labelling(l_language_Id);
            Labelling();

            lblMessage.InnerText = "";
            // Hidden on each request. Only btnDelete_Click, which runs after Page_Load, reopens
            // it, so the panel shows for that one response.
            pnlQuestion.Visible = false;

            if (!Page.IsPostBack)
            {
                string l_isAdminMode = Page.Request.QueryString["isAdminMode"];
                // Only the exact value "1", after trimming, turns admin mode on.
                if (!String.IsNullOrEmpty(l_isAdminMode) && l_isAdminMode.Trim() == "1")
                    IsAdminMode = true;
                else
                    IsAdminMode = false;

                // A missing or non-numeric definitionID gives 0, which the control treats as a new
                // definition.
                Definition_ID = Utility.ToInt32(Request.QueryString["definitionID"], 0);

                LoadDefinitionInfo();
                LoadDefinitionDetails();

                //Button visible
                if (IsAdminMode)
                {
                    btnCancel.Visible = false;
                    btnDelete.Visible = false;
                }
                else
                {
                    btnDelete.Visible = Definition_ID.Value > 0;
                }
            }
        }

        /// <summary>
        /// Header, footer and separator items have no data row and are skipped. Alternating rows
        /// get the alterRow class.
        /// </summary>
        private void repAddressField_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            HtmlInputCheckBox l_chk = null;
            HtmlGenericControl l_span = null;
            HtmlTableRow l_tr = null;


            if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
            {
                DataRow l_dr = ((DataRowView)e.Item.DataItem).Row;

                l_chk = (HtmlInputCheckBox)e.Item.FindControl("chkField");
                l_chk.Value = l_dr["nl_selectionfield_id"].ToString();
                l_chk.Checked = Convert.ToBoolean(l_dr["checked"]);

                l_span = (HtmlGenericControl)e.Item.FindControl("spnLabel");
                l_span.InnerText = l_dr["name"].ToString();

                l_tr = (HtmlTableRow)e.Item.FindControl("trRow");

                if (e.Item.ItemType == ListItemType.AlternatingItem)
                    l_tr.Attributes.Add("class", "alterRow");
            }
        }

        /// <summary>
        /// A topic id of 0 marks a category header row. It gets the Parent class and an onclick
        /// that passes its group class and its own client id to chkCategory_Click. Every checkbox
        /// of category 5 carries the class cat5, so the header and its topics share one group.
        /// Topic rows are indented 15px, and only they get the alterRow style.
        /// </summary>
        private void repCategories_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            HtmlInputCheckBox l_chk = null;
            HtmlGenericControl l_span = null;
            HtmlTableRow l_tr = null;


            if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
            {
                DataRow l_dr = ((DataRowView)e.Item.DataItem).Row;
                int l_topicId = Convert.ToInt32(l_dr["categories_topic_id"]);
                int l_categoryId = Convert.ToInt32(l_dr["categories_id"]);

                l_chk = (HtmlInputCheckBox)e.Item.FindControl("chkId");
                // This "category|topic" string is what SaveDefinitionDetailByCategories splits on
                // postback.
                l_chk.Value = string.Format("{0}|{1}", l_categoryId, l_topicId);
                l_chk.Checked = Convert.ToBoolean(l_dr["checked"]);
                l_chk.Attributes.Add("class", string.Format("cat{0}", l_categoryId));

                l_span = (HtmlGenericControl)e.Item.FindControl("spnLabel");
                l_span.InnerText = l_dr["title"].ToString();

                l_tr = (HtmlTableRow)e.Item.FindControl("trRow");

                if (l_topicId == 0)
                {
                    l_tr.Attributes.Add("class", "Parent");
                    l_chk.Attributes.Add("onclick", string.Format("chkCategory_Click('cat{0}', '{1}');", l_categoryId, l_chk.ClientID));
                }
                else
                {
                    HtmlTableCell l_td = (HtmlTableCell)e.Item.FindControl("tdChildrent");
                    l_td.Attributes.CssStyle.Add("padding-left", "15px");

                    if (e.Item.ItemType == ListItemType.AlternatingItem)
                    {
                        l_tr.Attributes.Add("class", "alterRow");
                    }
                }
            }
        }

        /// <summary>
        /// Same layout as the category list. An outbox id of 0 marks the template's header row,
        /// with the Parent class and a chkOutbox_Click onclick. Every checkbox of template 7
        /// carries the class out7, and outbox rows are indented and striped.
        /// </summary>
        private void repOutboxes_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            HtmlInputCheckBox l_chk = null;
            HtmlGenericControl l_span = null;
            HtmlTableRow l_tr = null;


            if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
            {
                DataRow l_dr = ((DataRowView)e.Item.DataItem).Row;
                int l_templateId = Convert.ToInt32(l_dr["parent_obj_id"]);
                int l_outboxId = Convert.ToInt32(l_dr["obj_id"]);

                l_chk = (HtmlInputCheckBox)e.Item.FindControl("chkOutboxId");
                // This "template|outbox" string is what SaveDefinitionDetailByNewsletters splits
                // on postback.
                l_chk.Value = string.Format("{0}|{1}", l_templateId, l_outboxId);
                l_chk.Checked = Convert.ToBoolean(l_dr["checked"]);
                l_chk.Attributes.Add("class", string.Format("out{0}", l_templateId));

                l_span = (HtmlGenericControl)e.Item.FindControl("spnOutbox");
                l_span.InnerText = l_dr["caption"].ToString();

                l_tr = (HtmlTableRow)e.Item.FindControl("trRow");

                if (l_outboxId == 0)
                {
                    l_tr.Attributes.Add("class", "Parent");
                    l_chk.Attributes.Add("onclick", string.Format("chkOutbox_Click('out{0}', '{1}');", l_templateId, l_chk.ClientID));
                }
                else
                {
                    HtmlTableCell l_td = (HtmlTableCell)e.Item.FindControl("tdOutboxChild");
                    l_td.Attributes.CssStyle.Add("padding-left", "15px");

                    if (e.Item.ItemType == ListItemType.AlternatingItem)
                    {
                        l_tr.Attributes.Add("class", "alterRow");
                    }
                }
            }
        }
        #region type 0 new deffinition

        /// <summary>
        /// Runs only when the validators pass, including custDefinitionName. An id above 0 is
        /// updated; otherwise a new definition is inserted and its id is shown. Then all three
        /// checkbox lists are saved. Outside admin mode the user is sent back to
        /// SelectionDefinition.aspx with the same lang; in admin mode the control stays on screen.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {
            if (Page.IsValid)
            {
                // The Definition_ID getter never returns null, so this check passes whenever the
                // page is valid.
                if (Definition_ID.HasValue)
                {

                    if (Definition_ID.Value > 0)
                    {
                        UpdateDefinition();
                    }
                    else
                    {
                        InsertDefinition();
                        txtDefinitionID.Value = Definition_ID.Value.ToString();
                    }

                    SaveDefinitionDetailByAddresses();

                    SaveDefinitionDetailByCategories();

                    SaveDefinitionDetailByNewsletters();

                    if (!IsAdminMode)
                        Page.Response.Redirect(string.Format("SelectionDefinition.aspx?lang={0}", MaskLanguage));
                }
            }
        }

        /// <summary>
        /// Leaves without saving and keeps the lang value in the URL.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            Page.Response.Redirect(string.Format("SelectionDefinition.aspx?lang={0}", MaskLanguage));
        }

        /// <summary>
        /// Only opens the confirmation panel; nothing is deleted here. The name is HTML-encoded
        /// because it goes into InnerHtml. When MaskLanguage is 0, the label is used as-is and the
        /// name is not inserted into its {0} placeholder.
        /// </summary>
        private void btnDelete_Click(object sender, EventArgs e)
        {
            string l_DefinitionName = HttpUtility.HtmlEncode(txtDefinitionName.Value.Trim());
            string l_delete = MaskLanguage == 0 ? CULabelling.getString("DeleteNewsletterBasisQuestionLabel") : string.Format(CULabelling.getString("DeleteNewsletterBasisQuestionLabel"), l_DefinitionName);
            lblDeleteQuestion.InnerHtml = l_delete;


            pnlQuestion.Visible = true;
        }

        #endregion
        #region delete popup

        /// <summary>
        /// Closing the popup only hides it; the definition is left as it is.
        /// </summary>
        private void imgClose_Click(object sender, ImageClickEventArgs e)
        {
            pnlQuestion.Visible = false;
        }

        private void btnNoDelete_Click(object sender, EventArgs e)
        {
            pnlQuestion.Visible = false;
        }

        /// <summary>
        /// If CheckSectionDefinitionUsedInTemplate reports that the definition is in use, the deny
        /// message is shown and nothing is deleted. Otherwise the definition is deleted and the
        /// user is sent back to the list.
        /// </summary>
        private void btnYesDelete_Click(object sender, EventArgs e)
        {
            if (NL_SelectionDefinition.CheckSectionDefinitionUsedInTemplate(Definition_ID.Value))
            {
                lblMessage.InnerText = CULabelling.getString("DenyDeleteNewsletterBasisLabel");
                pnlQuestion.Visible = false;
            }
            else
            {
                NL_SelectionDefinition.DeleteDefinition(Definition_ID.Value);

                Page.Response.Redirect(string.Format("SelectionDefinition.aspx?lang={0}", MaskLanguage));
            }
        }
        #endregion

        #region custom
        /// <summary>
        /// A name that is empty or only whitespace fails, and the error text is set to the
        /// localized RequiredFieldLabel.
        /// </summary>
        private void custDefinitionName_ServerValidate(object sender, ServerValidateEventArgs e)
        {
            if (txtDefinitionName.Value.Trim() == "")
            {
                custDefinitionName.ErrorMessage = CULabelling.getString("RequiredFieldLabel");
                e.IsValid = false;
                return;
            }
            e.IsValid = true;
        }
        #endregion
        #region Web Form Designer generated code
        /// <summary>
        /// The handlers are attached during Init, before Load and before postback events are
        /// raised, so button clicks and ItemDataBound reach them.
        /// </summary>
        override protected void OnInit(EventArgs e)
        {
            base.OnInit(e);
            InitializeComponent();
        }

        /// <summary>
        ///		Required method for Designer support - do not modify
        ///		the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.repAddressField.ItemDataBound += new System.Web.UI.WebControls.RepeaterItemEventHandler(this.repAddressField_ItemDataBound);
            this.repCategories.ItemDataBound += new System.Web.UI.WebControls.RepeaterItemEventHandler(this.repCategories_ItemDataBound);
            this.repOutboxes.ItemDataBound += new System.Web.UI.WebControls.RepeaterItemEventHandler(this.repOutboxes_ItemDataBound);

            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);

            //popup
            this.imgClose.Click += new ImageClickEventHandler(this.imgClose_Click);
            this.btnNoDelete.Click += new System.EventHandler(this.btnNoDelete_Click);
            this.btnYesDelete.Click += new System.EventHandler(this.btnYesDelete_Click);

            this.custDefinitionName.ServerValidate += new ServerValidateEventHandler(custDefinitionName_ServerValidate);
        }
        #endregion
        #endregion
    }
}
