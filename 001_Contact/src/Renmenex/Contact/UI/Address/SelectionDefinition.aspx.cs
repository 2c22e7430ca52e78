/*
 * Lists the non-hidden newsletter selection definitions in a sortable grid and lets the user open
 * one for editing, add a new one or delete one after confirming. Page_Load labels the page and
 * binds the grid only on the first request. Sort links and the delete confirmation reload the grid
 * through LoadDefinitions. The current sort column and direction are kept in view state, so a
 * reload after a delete keeps the user's order. A delete first stores the row id on btnYesDelete
 * and shows pnlQuestion. The Yes button then checks template usage before removing the row.
 */
namespace Renmenex.Contact.UI.Address
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    using Renmenex.Contact.UI.Address.controls;
    using Renmenex.Labelling;
    using Renmenex.Contact;
    using Renmenex.ContentUpdate;
    using DB = Renmenex.Contact.DB;
    using Utility = Renmenex.Contact.Utility;
    
    public partial class SelectionDefinition : System.Web.UI.Page
    {
        /// <summary>
        /// Column names that may appear in the ORDER BY clause. LoadDefinitions falls back to the
        /// id column for any other value.
        /// </summary>
        private static readonly string[] SortFields = { "nl_selection_definition_id", "definition_Name", "status" };

        /// <summary>
        /// Text lookup built in Page_Load for the user's UI language. It must exist before
        /// Labelling, SetTabBar or any grid binding runs.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;

        /// <summary>
        /// Language id taken from the "lang" query value. It picks which translated definition name
        /// is shown, and it is passed on in the edit link.
        /// </summary>
        protected int MaskLanguage;

        /// <summary>
        /// Sort column kept in view state so it survives postbacks. It defaults to the id column
        /// until a sort is chosen.
        /// </summary>
        private string CurrentSortField
        {
            get
            {
                if (ViewState["SD_CurrentSortField"] == null) return "nl_selection_definition_id";
                return ViewState["SD_CurrentSortField"].ToString();
            }
            set
            {
                ViewState["SD_CurrentSortField"] = value;
            }
        }
        /// <summary>
        /// Sort direction kept in view state next to the column. It defaults to "ASC".
        /// </summary>
        private string CurrentSortDirection
        {
            get
            {
                if (ViewState["SD_CurrentSortDirection"] == null) return "ASC";
                return ViewState["SD_CurrentSortDirection"].ToString();
            }
            set
            {
                ViewState["SD_CurrentSortDirection"] = value;
            }
        }

        private void Labelling()
        {
            TitleLabel.InnerText = CULabelling.getString("NewsletterBasisSelectionsLabel");
            FieldSetLegend.InnerText = CULabelling.getString("BaseSchemaNewsletterSelectionsLabel");
            btnAddNew.Text = CULabelling.getString("AddButton");
            btnNoDelete.Text = CULabelling.getString("NoButton");
            btnYesDelete.Text = CULabelling.getString("YesButton");
            spnDeleteTitleLabel.InnerText = CULabelling.getString("DeleteButton");
        }

        /// <summary>
        /// Runs the list query with a checked sort and binds the result to grdDefinition. The
        /// checked values are also written back to view state. For example, "status" and "desc"
        /// give "order by status desc", while "foo" and "up" give "order by
        /// nl_selection_definition_id ASC".
        /// </summary>
        private void LoadDefinitions(string sortField, string sortDirection)
        {
            if (Array.FindIndex(SortFields, f => string.Equals(f, sortField, StringComparison.OrdinalIgnoreCase)) < 0)
                sortField = "nl_selection_definition_id";
            if (!string.Equals(sortDirection, "ASC", StringComparison.OrdinalIgnoreCase) && !string.Equals(sortDirection, "DESC", StringComparison.OrdinalIgnoreCase))
                sortDirection = "ASC";

            CurrentSortField = sortField;
            CurrentSortDirection = sortDirection;

            // The definition name comes from the mask language. Isnull falls back to the name in
            // the default language when no translation exists. The columns come out as id, status,
            // name, and grdDefinition_RowDataBound reads them by those positions.
            string sql = 
            @"
            Select nl_selection_definition_id, status, 
            Isnull((select definition_name 
            from NL_SELECTION_DEFINITION_NAME 
            where fk_nl_selection_definition_id = nl_selection_definition_id and fk_CUB_Language_id = @fk_CUB_Language_id), 
            (select definition_name 
            from NL_SELECTION_DEFINITION_NAME 
            where fk_nl_selection_definition_id = nl_selection_definition_id and fk_CUB_Language_id = @defaultLanguage)) definition_name 
            From NL_Selection_Definition 
            Where hide = 0 
            order by {0} {1}";

            // Only the checked column and direction are placed into the text here. The language
            // ids go in as SQL parameters.
            sql = String.Format(sql, CurrentSortField, CurrentSortDirection);                       

            SqlParameter[] parameters = new SqlParameter[] { 
                new SqlParameter("@fk_cub_language_id", SqlDbType.Int) {Value = MaskLanguage},
                new SqlParameter("@defaultLanguage", SqlDbType.Int) {Value = GetDefaultLanguage()}
            };

            DataSet selectionDefinitions = DB.GetDataset(sql, parameters);

            grdDefinition.DataSource = selectionDefinitions;
            grdDefinition.DataBind();
        }

        /// <summary>
        /// Reads the "defaultLanguage" setting and converts it with 0 passed as the fallback
        /// argument. The result is the second language in the name lookup.
        /// </summary>
        private int? GetDefaultLanguage()
        {
            return Utility.ToInt32(ContentUpdate.Utility.GetSettingValue("defaultLanguage"), 0);
        }

        /// <summary>
        /// Deletes the row, then rebinds the grid with the sort kept in view state.
        /// </summary>
        private void DeleteDefinition(int id)
        {
            NL_SelectionDefinition.DeleteDefinition(id);
            LoadDefinitions(CurrentSortField, CurrentSortDirection);
        }

        /// <summary>
        /// Builds the editor link. For example, id 7 with MaskLanguage 2 gives
        /// "SelectionFieldDefinition.aspx?Lang=2&amp;definitionID=7&amp;isAdminMode=0", and id 0 is
        /// what the Add button passes.
        /// </summary>
        private string MakeSelectionFieldDefinitionUrl(int id)
        {
            return string.Format("SelectionFieldDefinition.aspx?Lang={0}&definitionID={1}&isAdminMode={2}", MaskLanguage, id, 0);
        }

        private void SetTabBar()
        {
            TabBar1.TabCaption = new string[] { CULabelling.getString("SelectionBasisLabel") };

            TabBar1.TabLinks = new string[] { "" };

            TabBar1.Visible = true;
        }

        /// <summary>
        /// True only when the "NLAdditionalSelection" setting trims to exactly "1" and the current
        /// user is an admin.
        /// </summary>
        private bool IsShowAdditionalSelection()
        {
            var cuSetting = ContentUpdate.Utility.GetSettingValue("NLAdditionalSelection");

            //show if cu is set && logged user is admin
            if (cuSetting.Trim() == "1" && Identity.IsAdmin())  return true;
            return false;
        }

        protected void Page_Load(object sender, EventArgs e)
        {            
            // The message is cleared on every request, so a result text is shown only for the one
            // postback that set it.
            lblMessage.InnerText = string.Empty;

            try
            {
                // A missing "lang" value converts to 0. A non-numeric one throws, and the catch
                // also sets 0.
                MaskLanguage = Convert.ToInt32(Page.Request.QueryString["lang"]);
            }
            catch
            {
                MaskLanguage = 0;
            }

            int uilanguage;
            try
            {
                uilanguage = ContentUpdate.Identity.UILanguageId;
            }
            catch
            {
                uilanguage = 0;
            }

            CULabelling = new Renmenex.Labelling.Labelling(uilanguage);

            Labelling();
            SetTabBar();

            // The confirmation panel is hidden on every load. imgDelete_Click runs after Page_Load
            // and shows it again only when a delete is requested.
            pnlQuestion.Visible = false;

            // The grid is bound only on the first request. Later loads depend on the postback
            // handlers that call LoadDefinitions.
            if (!Page.IsPostBack)
            {
                LoadDefinitions(CurrentSortField, CurrentSortDirection);

                //hide add new, select columns if it's not displayed

                if (!IsShowAdditionalSelection())
                {
                    
                    btnAddNew.Visible = false;
                    
                    // Column 0 of the grid is hidden along with the Add button when the
                    // extra-selection feature is off.
                    grdDefinition.Columns[0].Visible = false;
                }
            }
        }


        /// <summary>
        /// The header row gets its three sort links, each marked against the current sort. Each
        /// data row gets tooltips, the delete argument and a localized Yes/No status.
        /// </summary>
        private void grdDefinition_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.Header)
            {//Sort
                LinkButton linkButton = (LinkButton)e.Row.FindControl("lnkID");
                ContentUpdate.UtilCommon.MakeSortItem(linkButton, "nl_selection_definition_id", CurrentSortField, CurrentSortDirection, CULabelling.getString("IDLabel"));

                linkButton = (LinkButton)e.Row.FindControl("lnkDefinitionName");
                ContentUpdate.UtilCommon.MakeSortItem(linkButton, "definition_Name", CurrentSortField, CurrentSortDirection, CULabelling.getString("SelectionNameLabel"));

                linkButton = (LinkButton)e.Row.FindControl("lnkStatus");
                ContentUpdate.UtilCommon.MakeSortItem(linkButton, "status", CurrentSortField, CurrentSortDirection, CULabelling.getString("ActiveLabel"));
            }
            else if (e.Row.RowType == DataControlRowType.DataRow)
            {
                DataRow row = ((DataRowView)e.Row.DataItem).Row;

                ImageButton imageButton = (ImageButton)e.Row.FindControl("imgUpdate");
                imageButton.ToolTip = CULabelling.getString("EditLabel");

                object oData = row.ItemArray.GetValue(2);
                // A null or DBNull name becomes an empty string, so the Base64 step below always
                // gets a string.
                string DefinitionName = oData != null && !Convert.IsDBNull(oData) ? oData.ToString() : "";

                imageButton = (ImageButton)e.Row.FindControl("imgDelete");
                imageButton.ToolTip = CULabelling.getString("DeleteLabel");

                // The delete argument is the id and the Base64 of the name joined by '|'. For
                // example, id 12 named "Kunden" gives "12|" followed by the encoded name, which
                // imgDelete_Click splits apart again.
                imageButton.CommandArgument = String.Format("{0}|{1}" ,row.ItemArray.GetValue(0),ContentUpdate.Utility.Base64Encode(DefinitionName));

                object status = row.ItemArray.GetValue(1);
                if (status != null && !Convert.IsDBNull(status))
                {
                    System.Web.UI.HtmlControls.HtmlGenericControl spnStatus = (System.Web.UI.HtmlControls.HtmlGenericControl)e.Row.FindControl("spnStatus");
                    // A bit column's value prints as "True" or "False", so it is lowercased before
                    // comparing with "true".
                    spnStatus.InnerText = status.ToString().ToLower() == "true" ? CULabelling.getString("YesLabel") : CULabelling.getString("NoLabel");
                }
            }
        }

        /// <summary>
        /// The link's argument must hold two Base64 parts, field and direction, split by '|'.
        /// LoadDefinitions replaces decoded values it does not accept.
        /// </summary>
        protected void Sort_Click(object sender, EventArgs e)
        {
            LinkButton linkButton = (LinkButton)sender;

            string[] commandArgument = linkButton.CommandArgument.Split('|');

            string newSortField = ContentUpdate.Utility.Base64Decode2(commandArgument[0]);
            string newSortDirection = ContentUpdate.Utility.Base64Decode2(commandArgument[1]);

            LoadDefinitions(newSortField, newSortDirection);
        }

        protected void imgUpdate_Click(object sender, ImageClickEventArgs e)
        {
            ImageButton imageButton = (ImageButton)sender;
            int? definitionID = Utility.ToInt32(imageButton.CommandArgument, 0);

            string url = MakeSelectionFieldDefinitionUrl(definitionID.Value);
            Response.Redirect(url);
        }

        /// <summary>
        /// Puts the chosen id on the Yes button and shows the confirmation. The name is decoded and
        /// HTML-encoded because the question is written as InnerHtml.
        /// </summary>
        protected void imgDelete_Click(object sender, ImageClickEventArgs e)
        {
            ImageButton imageButton = (ImageButton)sender;

            string[] commandArgument = imageButton.CommandArgument.Split('|');

            btnYesDelete.CommandArgument = commandArgument[0];
            pnlQuestion.Visible = true;

            string deleteMessage = "";

            // With language 0 the question text is used as it is, without the name filled in.
            if (MaskLanguage == 0)
                deleteMessage = CULabelling.getString("DeleteNewsletterBasisQuestionLabel");
            else
                deleteMessage = string.Format(CULabelling.getString("DeleteNewsletterBasisQuestionLabel"), 
                    HttpUtility.HtmlEncode(ContentUpdate.Utility.Base64Decode2(commandArgument[1])));
            
            lblDeleteQuestion.InnerHtml = deleteMessage;
        }

        private void btnAddNew_Click(object sender, EventArgs e)
        {
            string url = MakeSelectionFieldDefinitionUrl(0);
            Response.Redirect(url);
        }

        private void imgClose_Click(object sender, ImageClickEventArgs e)
        {
            btnYesDelete.CommandArgument = "";
            pnlQuestion.Visible = false;
        }

        private void btnNoDelete_Click(object sender, EventArgs e)
        {
            btnYesDelete.CommandArgument = "";
            pnlQuestion.Visible = false;
        }

        /// <summary>
        /// Refuses the delete when a template uses the definition. Otherwise it deletes only ids
        /// above 0 and keeps the panel open with an error for anything else.
        /// </summary>
        private void btnYesDelete_Click(object sender, EventArgs e)
        {
            Button button = (Button)sender;
            int? definitionID = Utility.ToInt32(button.CommandArgument, 0);

            //Check whether Definition used in The Template, if yes => show error message
            if (NL_SelectionDefinition.CheckSectionDefinitionUsedInTemplate(definitionID.Value))
            {
                lblMessage.InnerText = CULabelling.getString("DenyDeleteNewsletterBasisLabel");
                pnlQuestion.Visible = false;
                return;
            }

            if (definitionID.HasValue && definitionID.Value > 0)
            {
                DeleteDefinition(definitionID.Value);
                btnYesDelete.CommandArgument = "";
                pnlQuestion.Visible = false;
                lblMessage.InnerText = CULabelling.getString("DeleteNewsletterBasisLabel");
            }
            else
            {
                lblMessage.InnerText = CULabelling.getString("DeleteErrorMessage");
                pnlQuestion.Visible = true;
            }
        }

        /// <summary>
        /// These private handlers are attached during init, before postback events are raised, so
        /// clicks on these controls reach them.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);

            grdDefinition.RowDataBound += grdDefinition_RowDataBound;
            btnAddNew.Click += btnAddNew_Click;
            imgClose.Click += imgClose_Click;            
            btnNoDelete.Click += btnNoDelete_Click;
            btnYesDelete.Click += btnYesDelete_Click;
        }
    }
}
