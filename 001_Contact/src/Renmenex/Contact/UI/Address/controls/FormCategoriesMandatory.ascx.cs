/*
 * A user control that manages rows in NL_CATEGORIES_MANDATORY_FORMFIELD, each tying a category
 * topic to a form and a comma list of form field ids. On the first request, Page_Load takes the
 * form id from the "form" query value into view state and fills the topic dropdown and the grid;
 * labels are refreshed on every request. The edit image loads a row into the text boxes. Save
 * rejects a duplicate pairing of topic and form, then inserts or updates depending on whether the
 * ID box holds a positive id. Delete goes through a confirmation panel whose Yes button carries
 * the row id in CommandArgument. The sort field and direction live in view state and are checked
 * against fixed lists before they reach the ORDER BY clause.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Text;
using System.Text.RegularExpressions;

using Renmenex.ContentUpdate;
using Renmenex.ContentUpdate.UI.EditorControls;
using Renmenex.Labelling;
using Renmenex.Utility;

namespace Renmenex.Contact.UI.Address.controls
{
    public class FormCategoriesMandatory : System.Web.UI.UserControl
    {
        /// <summary>
        /// Created in Page_Load and used by every label and message lookup, so the event handlers
        /// rely on Load having run first.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// The UI language id, or 0 when it cannot be read. Topic names are looked up in this
        /// language first, then in the default language.
        /// </summary>
        protected int MaskLanguage;

        protected HtmlGenericControl lblFormulareTitle;

        protected HtmlGenericControl lblID;
        protected HtmlInputText txtID;
        protected HtmlGenericControl lblCategories;
        protected DropDownList drpCategoriesTopics;
        protected HtmlGenericControl lblFromIDs;
        protected HtmlInputText txtFromIDs;
        protected CustomValidator custFormIDs;
        protected Button btnSave;
        protected Button btnDelete;
        protected Button btnCancel;
        protected HtmlGenericControl lblMessage;
        protected GridView grdCategoriesMandatory;
        protected Panel pnlQuestion;
        protected HtmlGenericControl spnDeleteTitleLabel;
        protected ImageButton imgClose;
        protected HtmlGenericControl lblDeleteQuestion;
        protected Button btnYesDelete;
        protected Button btnNoDelete;

        /// <summary>
        /// Holds the raw sort field across postbacks; SafeSortField checks it when the query is
        /// built.
        /// </summary>
        private string CurrentSortField
        {
            get
            {
                if (ViewState["SCM_CurrentSortField"] == null)
                    return "categories_mandatory_formfield_id";
                return ViewState["SCM_CurrentSortField"].ToString();
            }
            set { ViewState["SCM_CurrentSortField"] = value; }
        }
        private string CurrentSortDirection
        {
            get
            {
                if (ViewState["SCM_CurrentSortDirection"] == null)
                    return "ASC";
                return ViewState["SCM_CurrentSortDirection"].ToString();
            }
            set { ViewState["SCM_CurrentSortDirection"] = value; }
        }

        /// <summary>
        /// Set only on the first request and carried in view state afterwards. Every grid query,
        /// duplicate check and save uses it as fk_form_id.
        /// </summary>
        private int CurrentFormID
        {
            get
            {
                object id = ViewState["SCM_CurrentFormID"];
                return (id != null ? Convert.ToInt32(id) : 0);
            }
            set { ViewState["SCM_CurrentFormID"] = value; }
        }

        #region Function

        #region UI

        /// <summary>
        /// Runs on every request, so texts follow the current UI language even on postbacks.
        /// </summary>
        private void Labelling()
        {
            lblFormulareTitle.InnerText = CULabelling.getString("FormularCategoriesMandatoryLabel");
            lblID.InnerText = CULabelling.getString("IDLabel");
            lblCategories.InnerText = CULabelling.getString("CategorieLabel");
            lblFromIDs.InnerText = CULabelling.getString("FormfieldsLabel") + "-ID";
            btnSave.Text = CULabelling.getString("SaveButton");
            btnCancel.Text = CULabelling.getString("ClearButton");
            btnDelete.Text = CULabelling.getString("DeleteButton");
            btnNoDelete.Text = CULabelling.getString("NoButton");
            btnYesDelete.Text = CULabelling.getString("YesButton");
            spnDeleteTitleLabel.InnerText = CULabelling.getString("DeleteButton");
            lblDeleteQuestion.InnerHtml = CULabelling.getString("DeleteQuestionMessage");
        }

        /// <summary>
        /// Returns distinct active topics of the configured categories. Each name is taken in
        /// MaskLanguage, and ISNULL falls back to the default language when that is missing;
        /// results are ordered by name.
        /// </summary>
        public DataSet GetTopics()
        {
            string sql = @"
            SELECT distinct categories_topics_id, 
            ISNULL((select ltrim(rtrim(topics)) from NL_topics where topics_id = fk_topics_id and fk_language_id = @fk_language_id), 
            (select ltrim(rtrim(topics)) from NL_topics where topics_id = fk_topics_id and fk_language_id = @defaultLanguage)) topics 
            FROM NL_CATEGORIES_TOPICS 
            WHERE status = '1' AND {0}
            ORDER BY topics ASC ";
            // Only the category filter is formatted into the SQL text, and its values are reduced
            // to digits and commas. The language values go in as parameters.
            sql = string.Format(sql, GetCategoriesSetting());

            SqlParameter[] parameters = new SqlParameter[]
			                            	{
			                            		new SqlParameter("@fk_language_id", SqlDbType.Int){Value = MaskLanguage},
                                                new SqlParameter("@defaultLanguage", SqlDbType.Int){Value = UtilCommon.GetDefaultLanguage()}
			                            	};
            return DB.GetDataset(sql, parameters);
        }

        /// <summary>
        /// Builds an IN filter from the "FlexibleMandatoryCategory" setting; for example, "1, 3"
        /// gives " fk_categories_id IN (1,3)". An empty result after cleanup falls back to category
        /// 1.
        /// </summary>
        private static string GetCategoriesSetting()
        {
            string settingValue = SafeNumberString(Renmenex.ContentUpdate.Utility.GetSettingValue("FlexibleMandatoryCategory"));
            if(string.IsNullOrEmpty(settingValue))
                settingValue = "1";  // 1 = Newsletter
            string filter = string.Format(" fk_categories_id IN ({0})", settingValue);
            return filter;
        }

        /// <summary>
        /// Splits on commas, strips every non-digit and drops empty pieces; for example, "2a, x,5"
        /// gives "2,5". When no digits remain at all, it returns "".
        /// </summary>
        private static string SafeNumberString(string str)
        {
            Regex digitsOnly = new Regex(@"[^0-9]+");
            var arrSplit = str.Split(',');
            var lst = new List<string>();
            for (int i = 0; i < arrSplit.Length; i++)
            {
                arrSplit[i] = digitsOnly.Replace(arrSplit[i], "");
                if (!string.IsNullOrEmpty(arrSplit[i]))
                    lst.Add(arrSplit[i]);
            }
            return (lst.Count == 0 ? "" : string.Join(",", lst.ToArray()));
        }

        /// <summary>
        /// Compares after trimming and ignoring case, then returns the listed spelling; for
        /// example, " topics" gives "Topics". Any other value falls back to the id column.
        /// </summary>
        private static string SafeSortField(string sortField)
        {
            string[] allowedFields = { "categories_mandatory_formfield_id", "Topics", "fk_form_id", "formfield_ids" };
            foreach (string field in allowedFields)
            {
                if (sortField != null && string.Equals(field, sortField.Trim(), StringComparison.OrdinalIgnoreCase))
                    return field;
            }
            return "categories_mandatory_formfield_id";
        }

        /// <summary>
        /// Only "DESC" in any case, with surrounding spaces allowed, gives DESC; everything else,
        /// null included, gives ASC.
        /// </summary>
        private static string SafeSortDirection(string sortDirection)
        {
            return (sortDirection != null && sortDirection.Trim().Equals("DESC", StringComparison.OrdinalIgnoreCase)) ? "DESC" : "ASC";
        }

        /// <summary>
        /// The item value is categories_topics_id, which Save and IsExisted read through
        /// SelectedValue.
        /// </summary>
        private void LoadTopics()
        {
            drpCategoriesTopics.Items.Clear();
            drpCategoriesTopics.DataSource = GetTopics();
            drpCategoriesTopics.DataTextField = "topics";
            drpCategoriesTopics.DataValueField = "categories_topics_id";
            drpCategoriesTopics.DataBind();
        }
        #endregion

        /// <summary>
        /// Lists the rows of the current form with the topic name, using the same language fallback
        /// as GetTopics. ORDER BY cannot take SQL parameters, so the sort field and direction are
        /// passed through the whitelists before being placed in the text.
        /// </summary>
        public DataSet GetCategoriesMandatories()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(@"SELECT categories_mandatory_formfield_id, fk_form_id, formfield_ids, ");
            sql.Append(@"ISNULL((select top 1 LTRIM(rtrim(topics)) ");
            sql.Append(@"from NL_TOPICS inner join NL_CATEGORIES_TOPICS on topics_id = fk_topics_id ");
            sql.Append(@"where categories_topics_id = fk_categories_topics_id and status = 1 and fk_language_id = @fk_language_id), ");
            sql.Append(@"(select top 1 LTRIM(rtrim(topics)) ");
            sql.Append(@"from NL_TOPICS inner join NL_CATEGORIES_TOPICS on topics_id = fk_topics_id ");
            sql.Append(@"where categories_topics_id = fk_categories_topics_id and status = 1 and fk_language_id = @defaultLanguage) ");
            sql.Append(@") topics ");
            sql.Append(@"FROM NL_CATEGORIES_MANDATORY_FORMFIELD ");
            sql.Append(@"WHERE fk_form_id = @fk_form_id ");
            sql.AppendFormat(@"ORDER BY {0} {1}", SafeSortField(CurrentSortField), SafeSortDirection(CurrentSortDirection));

            SqlParameter[] parameters = new SqlParameter[3];

            SqlParameter parameter = new SqlParameter("@fk_language_id", SqlDbType.Int);
            parameter.Value = MaskLanguage;
            parameters[0] = parameter;

            parameter = new SqlParameter("@defaultLanguage", SqlDbType.Int);
            parameter.Value = UtilCommon.GetDefaultLanguage();
            parameters[1] = parameter;

            parameter = new SqlParameter("@fk_form_id", SqlDbType.Int);
            parameter.Value = CurrentFormID;
            parameters[2] = parameter;

            return DB.ExecuteDataset(sql.ToString(), parameters);
        }

        /// <summary>
        /// Stores the sort state before querying, so both GetCategoriesMandatories and the header
        /// links in RowDataBound see the new values.
        /// </summary>
        private void LoadCategoriesMandatories(string sortField, string sortDirection)
        {
            CurrentSortField = sortField;
            CurrentSortDirection = sortDirection;
            grdCategoriesMandatory.DataSource = GetCategoriesMandatories();
            grdCategoriesMandatory.DataBind();
        }

        public DataSet GetCategoriesMandatory(int categoriesMandatoryID)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(@"SELECT * ");
            sql.Append(@"FROM NL_CATEGORIES_MANDATORY_FORMFIELD ");
            sql.Append(@"WHERE categories_mandatory_formfield_id = @categories_mandatory_formfield_id");

            SqlParameter[] parameters = new SqlParameter[1];

            SqlParameter parameter = new SqlParameter("@categories_mandatory_formfield_id", SqlDbType.Int);
            parameter.Value = categoriesMandatoryID;
            parameters[0] = parameter;

            return DB.GetDataset(sql.ToString(), parameters);
        }

        /// <summary>
        /// Fills the ID box, the dropdown and the field ids from the row. Any exception, for
        /// example Rows[0] failing when no row matches, clears the two text boxes instead.
        /// </summary>
        private void LoadCategoriesMandatory(int categoriesMandatoryID)
        {
            DataSet ds = GetCategoriesMandatory(categoriesMandatoryID);
            try
            {
                if (ds != null)
                {
                    txtID.Value = ds.Tables[0].Rows[0]["categories_mandatory_formfield_id"].ToString();
                    string categoriesID = ds.Tables[0].Rows[0]["fk_categories_topics_id"].ToString();
                    drpCategoriesTopics.SelectedValue = categoriesID;
                    txtFromIDs.Value = ds.Tables[0].Rows[0]["formfield_ids"].ToString();
                }
            }
            catch (Exception)
            {
                txtID.Value = "";
                txtFromIDs.Value = "";
            }
        }

        /// <summary>
        /// Checks whether another row already pairs the selected topic with this form. When the ID
        /// box holds a positive id, that row is excluded, so editing a row does not count itself.
        /// For example, editing row 5 while row 8 has the same topic and form gives a count of 1,
        /// which means true.
        /// </summary>
        private bool IsExisted()
        {
            bool isExisted = false;
            string sql = @"
            If(@categories_mandatory_formfield_id > 0) Begin 
            Select COUNT(*) From NL_CATEGORIES_MANDATORY_FORMFIELD 
            Where fk_categories_topics_id = @categories_topics_id and 
            fk_form_id = @fk_form_id and categories_mandatory_formfield_id <> @categories_mandatory_formfield_id 
            End Else Begin 
            Select COUNT(*) From NL_CATEGORIES_MANDATORY_FORMFIELD 
            Where fk_categories_topics_id = @categories_topics_id and fk_form_id = @fk_form_id End ";

            SqlParameter[] parameters = new SqlParameter[3];

            SqlParameter parameter = new SqlParameter("@categories_topics_id", SqlDbType.Int);
            parameter.Value = drpCategoriesTopics.SelectedValue;
            parameters[0] = parameter;

            parameter = new SqlParameter("@fk_form_id", SqlDbType.Int);
            parameter.Value = CurrentFormID;
            parameters[1] = parameter;

            parameter = new SqlParameter("@categories_mandatory_formfield_id", SqlDbType.Int);
            parameter.Value = GetCategoryMandatoryFormField_ID();
            parameters[2] = parameter;

            object result = DB.ExecuteScalar(sql, parameters);
            // A DBNull result counts as not existing.
            if (!Convert.IsDBNull(result))
            {
                isExisted = Convert.ToInt32(result) > 0;
            }
            return isExisted;
        }

        private int Save()
        {
            string sql = @"
            If(@categories_mandatory_formfield_id > 0) Begin 
            Update NL_CATEGORIES_MANDATORY_FORMFIELD 
            Set fk_categories_topics_id = @categories_topics_id, fk_form_id = @fk_form_id, formfield_ids = @formfield_ids 
            Where categories_mandatory_formfield_id = @categories_mandatory_formfield_id 
            Select @categories_mandatory_formfield_id End Else Begin 
            Insert Into NL_CATEGORIES_MANDATORY_FORMFIELD(fk_categories_topics_id,fk_form_id,formfield_ids) 
            Values(@categories_topics_id, @fk_form_id, @formfield_ids) Select @@IDENTITY End ";

            SqlParameter[] parameters = new SqlParameter[4];

            SqlParameter parameter = new SqlParameter("@categories_topics_id", SqlDbType.Int);
            parameter.Value = drpCategoriesTopics.SelectedValue;
            parameters[0] = parameter;

            parameter = new SqlParameter("@fk_form_id", SqlDbType.Int);
            parameter.Value = CurrentFormID;
            parameters[1] = parameter;

            // The field ids are stored as text of at most 100 characters.
            parameter = new SqlParameter("@formfield_ids", SqlDbType.VarChar, 100);
            parameter.Value = txtFromIDs.Value.Trim();
            parameters[2] = parameter;

            parameter = new SqlParameter("@categories_mandatory_formfield_id", SqlDbType.Int);
            parameter.Value = GetCategoryMandatoryFormField_ID();
            parameters[3] = parameter;

            object result = DB.ExecuteScalar(sql, parameters);
            return Convert.ToInt32(result);
        }

        private void Delete(int id)
        {
            string sql = @"	Delete From NL_CATEGORIES_MANDATORY_FORMFIELD 
							Where categories_mandatory_formfield_id = @categories_mandatory_formfield_id ";

            SqlParameter[] parameters = new SqlParameter[1];

            SqlParameter parameter = new SqlParameter("@categories_mandatory_formfield_id", SqlDbType.Int);
            parameter.Value = id;
            parameters[0] = parameter;

            DB.ExecuteNonQuery(sql, parameters);
        }

        /// <summary>
        /// The ID box is the only place the edited row's id is kept across postbacks. A value of 0
        /// means "new row" to Save and IsExisted.
        /// </summary>
        private int GetCategoryMandatoryFormField_ID()
        {
            return Utility.ToInt32(txtID.Value.Trim(), 0).Value;
        }

        /// <summary>
        /// Empties the ID box, so the next save inserts a new row; the dropdown selection is left
        /// as it is.
        /// </summary>
        private void Clear()
        {
            txtID.Value = "";
            txtFromIDs.Value = "";
        }

        #endregion

        #region Events
        /// <summary>
        /// The panel is hidden on every Load. Click handlers run after Load, so the delete handlers
        /// can show it again during the same request.
        /// </summary>
        protected void Page_Load(object sender, System.EventArgs e)
        {
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            }
            catch
            {
                MaskLanguage = 0;
            }
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            Labelling();
            lblMessage.InnerText = "";
            pnlQuestion.Visible = false;

            if (!IsPostBack)
            {
                // Read only on the first request; later postbacks take the form id from view
                // state.
                int? id = Utility.ToInt32(Request.QueryString["form"], 0);
                CurrentFormID = id.Value;

                LoadTopics();
                LoadCategoriesMandatories("categories_mandatory_formfield_id", "ASC");
            }
        }

        /// <summary>
        /// CommandArgument holds the row id; only a positive id loads the row into the editor.
        /// </summary>
        protected void imgUpdate_Click(object sender, ImageClickEventArgs e)
        {
            ImageButton ibtn = (ImageButton)sender;
            int? id = Utility.ToInt32(ibtn.CommandArgument, 0);
            if (id.HasValue && id.Value > 0)
            {
                LoadCategoriesMandatory(id.Value);
            }
        }

        /// <summary>
        /// Stores the row id on the Yes button so that confirming deletes this row.
        /// </summary>
        protected void imgDelete_Click(object sender, ImageClickEventArgs e)
        {
            ImageButton ibtn = (ImageButton)sender;
            btnYesDelete.CommandArgument = ibtn.CommandArgument;
            pnlQuestion.Visible = true;
        }

        /// <summary>
        /// The Yes button only gets an id when the ID box holds a positive one; otherwise Yes finds
        /// no id and leaves the panel open.
        /// </summary>
        private void btnDelete_Click(object sender, EventArgs e)
        {
            pnlQuestion.Visible = true;
            int id = GetCategoryMandatoryFormField_ID();
            if (id > 0)
            {
                pnlQuestion.Visible = true;
                btnYesDelete.CommandArgument = id.ToString();
            }
        }

        /// <summary>
        /// Drops the pending id, so a later Yes click deletes nothing.
        /// </summary>
        private void btnNoDelete_Click(object sender, EventArgs e)
        {
            btnYesDelete.CommandArgument = "";
            pnlQuestion.Visible = false;
        }

        private void imgClose_Click(object sender, ImageClickEventArgs e)
        {
            btnYesDelete.CommandArgument = "";
            pnlQuestion.Visible = false;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            Clear();
        }

        /// <summary>
        /// A positive id deletes the row, reloads the grid with the current sort, clears the form
        /// and closes the panel; any other value keeps the panel visible.
        /// </summary>
        private void btnYesDelete_Click(object sender, EventArgs e)
        {
            Button btn = (Button)sender;
            int? id = Utility.ToInt32(btn.CommandArgument, 0);
            if (id.HasValue && id.Value > 0)
            {
                Delete(id.Value);
                LoadCategoriesMandatories(CurrentSortField, CurrentSortDirection);
                Clear();
                btnYesDelete.CommandArgument = "";
                pnlQuestion.Visible = false;
            }
            else
            {
                pnlQuestion.Visible = true;
            }
        }

        /// <summary>
        /// CommandArgument holds two parts separated by '|', the field and the direction, each
        /// decoded with Base64Decode2. The whitelists apply when the query is built.
        /// </summary>
        protected void Sort_Click(object sender, EventArgs e)
        {
            LinkButton lnk = (LinkButton)sender;
            string[] arg = lnk.CommandArgument.Split('|');
            string sortField = Renmenex.ContentUpdate.Utility.Base64Decode2(arg[0]);
            string sortDirection = Renmenex.ContentUpdate.Utility.Base64Decode2(arg[1]);

            LoadCategoriesMandatories(sortField, sortDirection);
        }

        /// <summary>
        /// Only the header row is handled. Each sort link gets a field name that matches an entry
        /// in SafeSortField, along with the current sort state.
        /// </summary>
        private void grdCategoriesMandatory_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.Header)
            {
                LinkButton lnk;
                lnk = (LinkButton)e.Row.FindControl("lnkID");
                UtilCommon.MakeSortItem(lnk, "categories_mandatory_formfield_id", CurrentSortField, CurrentSortDirection, CULabelling.getString("IDLabel"));

                lnk = (LinkButton)e.Row.FindControl("lnkTopic");
                UtilCommon.MakeSortItem(lnk, "Topics", CurrentSortField, CurrentSortDirection, CULabelling.getString("CategorieLabel"));

                lnk = (LinkButton)e.Row.FindControl("lnkFormID");
                UtilCommon.MakeSortItem(lnk, "fk_form_id", CurrentSortField, CurrentSortDirection, CULabelling.getString("FormLabel"));

                lnk = (LinkButton)e.Row.FindControl("lnkFormFieldIDs");
                UtilCommon.MakeSortItem(lnk, "formfield_ids", CurrentSortField, CurrentSortDirection, CULabelling.getString("FormfieldsLabel"));
            }
        }

        /// <summary>
        /// Page.IsValid includes the custFormIDs check. A duplicate pairing only shows a message
        /// and saves nothing.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {
            if (Page.IsValid)
            {
                if (IsExisted())
                {
                    lblMessage.InnerText = CULabelling.getString("CategoryFormExistedLabel");
                }
                else
                {
                    int id = Save();
                    txtID.Value = id.ToString();
                    lblMessage.InnerText = CULabelling.getString("DataSavedLabel");
                    LoadCategoriesMandatories(CurrentSortField, CurrentSortDirection);
                }
            }
        }

        /// <summary>
        /// An empty box is accepted. Otherwise each comma piece must parse as an int: "3, 7" passes
        /// because int.Parse allows surrounding spaces, while "3,x" and "3,,7" fail.
        /// </summary>
        private void custFormIDs_ServerValidate(object sender, ServerValidateEventArgs e)
        {
            bool isValid = true;
            string formFieldIDs = txtFromIDs.Value.Trim();
            if (formFieldIDs.Length > 0)
            {
                string[] ids = formFieldIDs.Split(',');
                try
                {
                    foreach (string id in ids)
                        int.Parse(id);
                }
                catch
                {
                    isValid = false;
                }
            }
            if (!isValid)
                custFormIDs.ErrorMessage = CULabelling.getString("SeparateFormfieldsLabel");
            e.IsValid = isValid;
        }
        #endregion

        #region Web Form Designer generated code
        /// <summary>
        /// Attaches the handlers on every request, before postback events are raised; without this,
        /// these buttons, the validator and the grid header would do nothing.
        /// </summary>
        override protected void OnInit(EventArgs e)
        {
            base.OnInit(e);
            grdCategoriesMandatory.RowDataBound += new GridViewRowEventHandler(grdCategoriesMandatory_RowDataBound);
            btnDelete.Click += new EventHandler(btnDelete_Click);
            btnNoDelete.Click += new EventHandler(btnNoDelete_Click);
            btnYesDelete.Click += new EventHandler(btnYesDelete_Click);
            imgClose.Click += new ImageClickEventHandler(imgClose_Click);
            btnCancel.Click += new EventHandler(btnCancel_Click);
            custFormIDs.ServerValidate += new ServerValidateEventHandler(custFormIDs_ServerValidate);
            btnSave.Click += new EventHandler(btnSave_Click);
        }
        #endregion

    }
}
