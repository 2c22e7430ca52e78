/*
 * Lists contacts with status 3 that are flagged as test recipients, in a sortable GridView whose
 * header carries category and language filters. Which flag counts depends on the
 * "NewsletterTestPersonSetting" value: "1" or "2" read per-category flags from the
 * contact-category links, "2" also filters by language, and any other value reads the contact's
 * own flag. Page_Load binds once with surname ascending, then on each postback reads the header
 * dropdowns and rebinds with the sort kept in ViewState. createSQLString feeds dgdBind and
 * FillLists, and row binding builds each contact's category list through GetCategories. Editing a
 * row can only clear a contact's own flag.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Renmenex.ContentUpdate;
using Renmenex.ContentUpdate.UI;
using Microsoft.ApplicationBlocks.Data;
using System.Data.SqlClient;

namespace Renmenex.Contact.UI.Address.controls
{
    public class testpersonen : System.Web.UI.UserControl
    {
        protected Renmenex.Labelling.Labelling CULabelling;
        protected Renmenex.Contact.Contact Contact;
        protected DataSet DSTestRecipient;
        protected string sqlString;
        /// <summary>
        /// UI language id for labels and lookups; stays 0 when the identity cannot supply one.
        /// </summary>
        private int MaskLanguage;
        private User LoginUser;
        protected HtmlGenericControl HeaderText;
        protected GridView TestRecipientGrid;
        protected TextBox SortTextBox;

        #region properties
        /// <summary>
        /// "1" and "2" switch the list to per-category test flags, "2" also enables the language
        /// filter; other values use the contact's own flag.
        /// </summary>
        string TestPersonSetting = string.Empty;
        /// <summary>
        /// "-1" means no category filter; it matches the synthetic "select all" row in the category
        /// dropdown.
        /// </summary>
        string SelectedCatTopic = "-1";
        string SelectedLanguage = "-1";
        /// <summary>
        /// Ids of internal category-topics; stays empty when the table has no "internal" column, so
        /// no entry is hidden as internal.
        /// </summary>
        DataTable InternalCatTopic = new DataTable();
        /// <summary>
        /// Whitelist of ORDER BY columns. Each entry matches a key given to a header sort link, so
        /// clicked sorts pass the check in createSQLString.
        /// </summary>
        private static readonly string[] SortFields =
            { "contact_id", "surname", "firstname", "email", "[LANGUAGE].name" };

        /// <summary>
        /// Holds a value once createSQLString has run in this or an earlier request; the getter
        /// calls ToString on whatever ViewState returns.
        /// </summary>
        private string CurrentSortExpression
        {
            get
            {
                return this.ViewState["_CurrentSortExpression_"].ToString();
            }
            set
            {
                this.ViewState["_CurrentSortExpression_"] = value;
            }
        }
        private string CurrentSortDirection
        {
            get
            {
                return this.ViewState["_CurrentSortDirection_"].ToString();
            }
            set
            {
                this.ViewState["_CurrentSortDirection_"] = value;
            }
        }
        #endregion

        #region Page Events

        protected void Page_Load(object sender, EventArgs e)
        {
            // Fallback to 0 when Identity.UILanguageId throws.
            MaskLanguage = 0;
            try
            {
                MaskLanguage = Identity.UILanguageId;
            }
            catch
            {
            }
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            this.Labelling();
            Contact = new Renmenex.Contact.Contact();
            TestPersonSetting = Renmenex.ContentUpdate.Utility.GetSettingValue("NewsletterTestPersonSetting");

            // Reads at most one row only to learn whether the "internal" column exists before
            // querying it.
            SqlDataReader sqlDr = SqlHelper.ExecuteReader(DB.Connection,
                CommandType.Text, "SELECT top 1 * FROM NL_CATEGORIES_TOPICS WHERE categories_topics_id =0");
            //INTERNAL
            if (UtilCommon.IsExistedColumn(sqlDr, "internal"))
                InternalCatTopic = DB.GetDataset("SELECT categories_topics_id FROM NL_CATEGORIES_TOPICS WHERE internal=1").Tables[0];
            sqlDr.Close();

            if (!this.Page.IsPostBack)
            {
                // Seeds the session copy so the first postback can tell whether the category
                // choice changed.
                Session["SelectedCatTopic"] = SelectedCatTopic;
                this.dgdBind("surname", "ASC");
            }

            LoginUser = new User(Renmenex.ContentUpdate.Identity.ContactId);

            //Grid
            TestRecipientGrid.Columns[7].Visible = false;
            TestRecipientGrid.Columns[0].Visible = false;
            TestRecipientGrid.Columns[1].Visible = true;

            // The extra column is shown only for the per-category modes.
            if (TestPersonSetting == "1" ||
                TestPersonSetting == "2")
            {
                TestRecipientGrid.Columns[9].Visible = true;
            }
            else
            {
                TestRecipientGrid.Columns[9].Visible = false;
            }

            //DataBind by Screen Event (not only by page_load)
            if (this.Page.IsPostBack)
            {
                // Header dropdowns are read here, during Load, because the rebind below uses them
                // before any click handler runs.
                DropDownList ddl = (DropDownList)TestRecipientGrid.HeaderRow.FindControl("ddLanguage");
                if (ddl != null && ddl.SelectedValue != null) SelectedLanguage = ddl.SelectedValue;

                DropDownList ddlCat = (DropDownList)TestRecipientGrid.HeaderRow.FindControl("ddCategory");
                if (ddlCat != null && ddlCat.SelectedValue != null)
                {
                    // A new category makes the earlier language choice meaningless, so the
                    // language filter is reset.
                    if (Convert.ToString(Session["SelectedCatTopic"]) != ddlCat.SelectedValue)
                        SelectedLanguage = "-1";

                    SelectedCatTopic = ddlCat.SelectedValue;
                    Session["SelectedCatTopic"] = SelectedCatTopic;
                }
                // Languages only filter categories whose topic is marked individualLanguage; for
                // "-1" this is always false.
                if (!IsIndividualLanguage())
                    SelectedLanguage = "-1";

                // Rebinds on every postback; handlers such as Sort_Click run after Load and may
                // bind again.
                this.dgdBind(CurrentSortExpression, CurrentSortDirection);
            }
        }
        #endregion
        private void Labelling()
        {
            TestRecipientGrid.Columns[0].HeaderText = "";
            TestRecipientGrid.Columns[1].HeaderText = "";
            TestRecipientGrid.Columns[3].HeaderText= CULabelling.getString("LastNameLabel");
            TestRecipientGrid.Columns[4].HeaderText = CULabelling.getString("FirstNameLabel");
            TestRecipientGrid.Columns[5].HeaderText = CULabelling.getString("EmailLabel");

            TestRecipientGrid.Columns[8].HeaderText = CULabelling.getString("LanguageLabel"); 
        }

        #region Grid Events

        protected void Sort_Click(object sender, System.EventArgs e)
        {
            //Verwenden Sie einen Parameter um das Feld zu bekomen wonach sie sortieren wollen !

            LinkButton nColumn = (LinkButton)sender;
            // The argument has the form "column|direction", each part decoded separately; bad
            // values are caught later by the whitelist in createSQLString.
            String[] strArg = nColumn.CommandArgument.Split('|');
            String strColumnName = Renmenex.ContentUpdate.Utility.Base64Decode2(strArg[0]);
            String strSortOrder = Renmenex.ContentUpdate.Utility.Base64Decode2(strArg[1]);

            this.dgdBind(strColumnName, strSortOrder);
        }

        /// <summary>
        /// Builds the list query and stores the sort it actually used in ViewState, so later binds
        /// keep it.
        /// </summary>
        private string createSQLString(string sortField, string sortDirection)
        {
            // Only whitelisted columns reach the ORDER BY text; anything else falls back to
            // surname.
            if (!SortFields.Contains(sortField, StringComparer.OrdinalIgnoreCase))
                sortField = "surname";
            if (!string.Equals(sortDirection, "ASC", StringComparison.OrdinalIgnoreCase) &&
                !string.Equals(sortDirection, "DESC", StringComparison.OrdinalIgnoreCase))
                sortDirection = "ASC";

            CurrentSortExpression = sortField;
            CurrentSortDirection = sortDirection;

            // The inner join drops contacts whose fk_language_id has no LANGUAGE row.
            sqlString = "SELECT contact_id, surname, firstname, email, test_recipient, " +
                         "[LANGUAGE].name";

            sqlString += " FROM NL_CONTACT INNER JOIN [LANGUAGE] " +
                         "on NL_CONTACT.fk_language_id = [LANGUAGE].language_id";

            sqlString += " WHERE fk_contactstatus_id = 3 ";

            if (TestPersonSetting == "1" ||
                TestPersonSetting == "2")
            {
                // Per-category mode: the contact must have an active link (status 1) flagged
                // test_recipient.
                sqlString += string.Format(" AND contact_id IN ");
                sqlString += "(";
                sqlString += " SELECT distinct a.fk_contact_id";
                sqlString += " FROM [NL_CONTACT_CATEGORIES_TOPICS] a LEFT JOIN [NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES] b";
                sqlString += " ON a.fk_categories_topics_id = b.fk_categories_topics_id";
                sqlString += " AND a.fk_contact_id = b.fk_contact_id";
                sqlString += " WHERE a.status = 1 AND a.test_recipient=1";

                // Ids are parsed to int before being formatted into the SQL, so a non-numeric
                // value just drops the filter.
                int catTopicId;
                if (SelectedCatTopic != "-1" && int.TryParse(SelectedCatTopic, out catTopicId))
                {
                    sqlString += string.Format(" AND a.fk_categories_topics_id = {0}", catTopicId);
                }

                if (TestPersonSetting == "2")
                {
                    int languageId;
                    // The b condition sits in WHERE, so it also drops links with no matching
                    // language row. Example: setting "2", category "5", language "3" gives "...
                    // AND a.fk_categories_topics_id = 5 AND b.fk_CUB_Languages_Id=3 )".
                    if (SelectedLanguage != "-1" && int.TryParse(SelectedLanguage, out languageId))
                        sqlString += string.Format(" AND b.fk_CUB_Languages_Id={0} ",
                            languageId);
                }

                sqlString += ")";                
            }
            else
            {
                sqlString += " AND (test_recipient = 1) ";
            }

            // Example tail: " ORDER BY [LANGUAGE].name DESC".
            sqlString = sqlString + " ORDER BY " + sortField + " " + sortDirection;
            return sqlString;
        }

        private void dgdBind(String sortField, String sortDirection)
        {
            DSTestRecipient = DB.GetDataset(createSQLString(sortField, sortDirection));

            // Counted before the placeholder row below is added, so the header still reports 0 for
            // an empty result.
            int iTestCounter = DSTestRecipient.Tables[0].Rows.Count;

            if (DSTestRecipient.Tables[0].Rows.Count == 0)
            {
                // With no rows a GridView renders no HeaderRow, and the filter dropdowns live
                // there. A blank row keeps them. Its DBNull contact_id makes GetCategories fail to
                // parse and return "".
                DSTestRecipient.Tables[0].Rows.Add(DSTestRecipient.Tables[0].NewRow());
            }

            TestRecipientGrid.DataSource = DSTestRecipient;
            // Lets SaveRow read the primary key through SelectedValue.
            TestRecipientGrid.DataKeyNames = new string[] { "contact_id" };
            TestRecipientGrid.DataBind();
            TestRecipientGrid.Visible = true;

            this.BindDropDown();

            HeaderText.InnerHtml = CULabelling.getString("CountTestContactLabel") +
                iTestCounter.ToString();
        }

        /// <summary>
        /// Rebinds with the stored sort and the given edit index (-1 leaves edit mode). Without the
        /// placeholder row an empty result has no HeaderRow, hence the null check.
        /// </summary>
        private void FillLists(int editIndex)
        {
            DSTestRecipient = DB.GetDataset(createSQLString(CurrentSortExpression, CurrentSortDirection));

            TestRecipientGrid.DataSource = DSTestRecipient;
            TestRecipientGrid.EditIndex = editIndex;
            TestRecipientGrid.DataBind();
            if (TestRecipientGrid.HeaderRow != null) this.BindDropDown();
        }

        private void SaveRow(GridViewRow dgiEditRow)
        {
            // Mit der folgenden zeile wird SelectedItem auf die Zeile gestzt
            //in der der Ereignis Update ausgel”st wurde
            //zu habe ich denn primery key von Zeile erhalten.
            TestRecipientGrid.SelectedIndex = dgiEditRow.RowIndex;
            // Mit der folgenden zeile wird ein Primarykey var zu geweisst.

            string strPrimaryKey = TestRecipientGrid.SelectedValue.ToString();

            // Only the contact-level flag can be edited; in per-category modes the row is just
            // refreshed.
            if (TestPersonSetting != "1" &&
                TestPersonSetting != "2")
            {
                bool blChebx = ((CheckBox)dgiEditRow.FindControl("ckbTestRecipient")).Checked;


                // Unchecking clears the flag and saves it; a checked box writes nothing.
                if (Convert.ToInt32(blChebx) == 0)
                {
                    Contact.Load(strPrimaryKey);
                    Contact.TestRecipient = false;
                    Contact.Save();
                }
            }
            this.FillLists(-1);
        }

        /// <summary>
        /// Grid handlers only rebind through FillLists, except updating, which saves first.
        /// </summary>
        protected void TestRecipientGrid_RowEditing(object sender, GridViewEditEventArgs e)
        {
            this.FillLists(e.NewEditIndex);
        }

        protected void TestRecipientGrid_RowCancelingEdit(object sender, GridViewCancelEditEventArgs e)
        {
            this.FillLists(-1);
        }

        protected void TestRecipientGrid_RowUpdating(object sender, GridViewUpdateEventArgs e)
        {
            this.SaveRow(TestRecipientGrid.Rows[e.RowIndex]);
        }
        #endregion
        protected void TestRecipientGrid_ItemDataBound(object sender, GridViewRowEventArgs e)
        {
            DataRowView drv = null;
            Literal litContacts = null;

            if (e.Row.RowType == DataControlRowType.Header)
            {
                LinkButton lnkSort = (LinkButton)e.Row.FindControl("lnkID");
                // Each sort key matches an entry in SortFields.
                UtilCommon.MakeSortItem(lnkSort, "contact_id", CurrentSortExpression, CurrentSortDirection,
                    CULabelling.getString("IDLabel"));

                lnkSort = (LinkButton)e.Row.FindControl("lnkSurname");
                UtilCommon.MakeSortItem(lnkSort, "surname", CurrentSortExpression, CurrentSortDirection,
                     CULabelling.getString("NameLabel"));

                lnkSort = (LinkButton)e.Row.FindControl("lnkFirstname");
                UtilCommon.MakeSortItem(lnkSort, "firstname", CurrentSortExpression, CurrentSortDirection,
                    CULabelling.getString("FirstNameLabel"));

                lnkSort = (LinkButton)e.Row.FindControl("lnkEmail");
                UtilCommon.MakeSortItem(lnkSort, "email", CurrentSortExpression, CurrentSortDirection,
                     CULabelling.getString("EmailLabel"));

                lnkSort = (LinkButton)e.Row.FindControl("lnkLanguageName");
                UtilCommon.MakeSortItem(lnkSort, "[LANGUAGE].name", CurrentSortExpression, CurrentSortDirection,
                    CULabelling.getString("LanguageLabel"));

                // The categories header is a plain label with no sort.
                lnkSort = (LinkButton)e.Row.FindControl("lnkCategories");

                lnkSort.Text = CULabelling.getString("CategorieLabel");
            }

            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                drv = (DataRowView)e.Row.DataItem;

                litContacts = (Literal)e.Row.FindControl("CategoriesLiteral");
                litContacts.Text = GetCategories(drv["contact_id"].ToString());
            }
        }

        /// <summary>
        /// Renders the contact's categories as an HTML list from NL_ListCheckedCategories, with one
        /// row per category-topic and, for individual-language topics, per language. Any exception
        /// yields "".
        /// </summary>
        private string GetCategories(string contactId)
        {
			try
			{
				int ContactId = System.Int32.Parse(contactId);
				SqlParameter[] commandParameters = new SqlParameter[2];

				commandParameters[0] = new SqlParameter("@contact_id", ContactId);
                commandParameters[1] = new SqlParameter("@language_id", MaskLanguage);
                DataSet dsCategoriesList = SqlHelper.ExecuteDataset(DB.Connection, CommandType.StoredProcedure,
														   "NL_ListCheckedCategories", commandParameters);

				if (dsCategoriesList.Tables.Count == 0) return string.Empty;

				System.Data.DataTable dt = new System.Data.DataTable();
				dt = dsCategoriesList.Tables[0];

				if (dt.Rows.Count == 0)
					return string.Empty;

				User user = new User(Int32.Parse(contactId));

				System.Text.StringBuilder sb = new System.Text.StringBuilder();
				sb.AppendLine("<ul class=\"List\" style=\"margin:0; padding:0\">");

				for (int i = 0; i < dt.Rows.Count; i++)
				{
					Boolean IsThisICT = true;

					DataRow dr = dt.Rows[i];

                    // Hides categories other than the one chosen in the header filter.
                    if (SelectedCatTopic != "-1" &&
                        !SelectedCatTopic.Equals(dr["categories_topics_id"].ToString(), StringComparison.OrdinalIgnoreCase))
                        continue;

                    // CatTopicContainLanguage looks at the whole table, not this row, so with a
                    // language selected either every row passes this check or none does.
                    if (SelectedLanguage != "-1")
                    {
                        if (!CatTopicContainLanguage(dt)) continue;
                    }

					//Internal
					if (InternalCatTopic.Rows.Count > 0 && InternalCatTopic.Select(string.Format("categories_topics_id={0}",
					    dr["categories_topics_id"].ToString())).Length != 0)
						if (!user.Internal)	IsThisICT = false;

					if (dr["individuallanguage"].ToString().Equals("false", StringComparison.OrdinalIgnoreCase))
					{
						if (IsThisICT)
						{
							sb.AppendLine();
							sb.AppendFormat("<li><b>{0}</b></li>", dr["topics"].ToString());
						}
					}
					else
					{
						// Rows sharing a categories_topics_id are merged into one item, which
						// assumes the procedure returns them next to each other.
						if (IsThisICT)
						{
							sb.AppendLine();
							sb.AppendFormat("<li><b>{0}</b>", dr["topics"].ToString());

							// ti counts rows taken into the group; the first language opens the
							// parenthesis, later ones add a comma. With setting "2": "<b>Topic</b>
							// (English, French)".
							int ti = 0;
							string strKeyCatTop = dr["categories_topics_id"].ToString();
							for (int j = i; j < dt.Rows.Count; j++)
							{
								dr = dt.Rows[j];

								if (strKeyCatTop == dr["categories_topics_id"].ToString())
								{
									if (TestPersonSetting == "2")
									{
										if (ti == 0)
											sb.AppendFormat(" ({0}", dr["languagename"].ToString());
										else
											sb.AppendFormat(", {0}", dr["languagename"].ToString());
									}

                                    // i advances with each row used, and on the first different id
                                    // it steps back one so the outer i++ lands on that row. Ids
                                    // 7,7,9 from i=0: i becomes 2, then 1 at the break, and the
                                    // outer loop continues at row 2 (id 9).
                                    i++;
								}
								else
								{
                                    i--;
                                    break;
								}

								ti++;
							}
							if (TestPersonSetting == "2")
								sb.AppendLine(")");

							sb.AppendLine("</li>");
						}
					}
				}
				sb.AppendLine("</ul>");				

				return sb.ToString();
			}
			catch
			{
				return "";
			}
        }

        /// <summary>
        /// Called after DataBind, so it fills the rebuilt header controls and restores the current
        /// filter choices.
        /// </summary>
        private void BindDropDown()
        {
            DropDownList ddl = (DropDownList)TestRecipientGrid.HeaderRow.FindControl("ddCategory");

            if (ddl != null)
            {
                ddl.DataSource = GetCategoryTopics();
                ddl.DataTextField = "topics";
                ddl.DataValueField = "categories_topics_id";
                ddl.DataBind();
                SetSelectedValue(ddl, SelectedCatTopic);
            }
            ddl = (DropDownList)TestRecipientGrid.HeaderRow.FindControl("ddLanguage");
            if (ddl != null)
            {
                // The language filter exists only in mode "2", and is usable only for
                // individual-language categories.
                if (TestPersonSetting != "2")
                {
                    ddl.Visible = false;
                }
                else
                {
                    ddl.Visible = true;
                    ddl.DataSource = GetLanguageList();
                    ddl.DataTextField = "fullname";
                    ddl.DataValueField = "_CUB_LANGUAGES_ID";

                    ddl.DataBind();

                    ddl.Enabled = IsIndividualLanguage();
                    if (!ddl.Enabled) SelectedLanguage = "-1";
                    SetSelectedValue(ddl, SelectedLanguage);
                }
            }
        }

        private DataSet GetCategoryTopics()
        {
            // Active category-topics that have at least one test-recipient link, named in the UI
            // language, plus a synthetic -1 "select all" row. Its sort value 0 keeps it first, the
            // rest follow by name.
            string strSqlQuery = @"
            SELECT distinct categories_topics_id, 
            ISNULL((select ltrim(rtrim(topics)) from NL_topics where topics_id = fk_topics_id and fk_language_id = @fk_language_id), 
            (select ltrim(rtrim(topics)) from NL_topics where topics_id = fk_topics_id and fk_language_id = @defaultLanguage)) topics, 1 as sort, isnull(NL_TOPICS.individualLanguage,0) as individualLanguage 
            FROM NL_CATEGORIES_TOPICS INNER JOIN NL_TOPICS ON NL_CATEGORIES_TOPICS.fk_topics_id = NL_TOPICS.topics_id 
            INNER JOIN NL_CONTACT_CATEGORIES_TOPICS ON NL_CATEGORIES_TOPICS.categories_topics_id = NL_CONTACT_CATEGORIES_TOPICS.fk_categories_topics_id 
            WHERE NL_CATEGORIES_TOPICS.status = 1 AND NL_TOPICS.fk_language_id = @fk_language_id 
             AND NL_CONTACT_CATEGORIES_TOPICS.test_recipient =1 
            UNION 
            SELECT -1 as categories_topics_id, @selectAll as topics, 0 as sort, 0 as individualLanguage 
            ORDER BY sort, topics ASC ";

            SqlParameter[] parameters = new SqlParameter[3];

            SqlParameter para = new SqlParameter("@fk_language_id", SqlDbType.Int);
            para.Value = MaskLanguage;
            parameters[0] = para;

            para = new SqlParameter("@defaultLanguage", SqlDbType.Int);
            para.Value = UtilCommon.GetDefaultLanguage();
            parameters[1] = para;

            para = new SqlParameter("@selectAll", SqlDbType.NVarChar);
            para.Value = CULabelling.getString("SelectAllLabel") ?? string.Empty;
            parameters[2] = para;

            return DB.GetDataset(strSqlQuery, parameters);
        }

        private DataSet GetLanguageList()
        {
            SqlParameter[] parameters = new SqlParameter[2];

            parameters[0] = new SqlParameter("@fk_language_id", SqlDbType.Int);
            parameters[0].Value = MaskLanguage;

            parameters[1] = new SqlParameter("@selectAll", SqlDbType.NVarChar);
            parameters[1].Value = CULabelling.getString("SelectAllLabel") ?? string.Empty;

            // Languages used by test-recipient links, named in the UI language, narrowed to the
            // chosen category, plus a -1 "select all" row.
            string strSql = @"select DISTINCT _CUB_LANGUAGES_ID, name AS fullname 
                                        from udvw_CategoryLanguages INNER JOIN NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES 
                                        ON udvw_CategoryLanguages._CUB_LANGUAGES_ID = NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES.fk_CUB_Languages_Id
                                        WHERE fk_language_id = @fk_language_id 
                                        AND NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES.test_recipient=1 ";

            int catTopicId;
            if (SelectedCatTopic != "-1" && int.TryParse(SelectedCatTopic, out catTopicId))
                strSql += " AND fk_categories_topics_id=" + catTopicId;

            strSql += " UNION SELECT -1 AS _CUB_LANGUAGES_ID, @selectAll AS fullname";

            return DB.GetDataset(strSql, parameters);
        }

        /// <summary>
        /// Item values are trimmed and compared case-insensitively; with no match the current
        /// selection stays.
        /// </summary>
        private void SetSelectedValue(DropDownList dropdown, string value)
        {
            foreach (ListItem li in dropdown.Items)
            {
                if (li.Value.Trim().Equals(value, StringComparison.OrdinalIgnoreCase))
                {
                    // Clears the old selection first, since a DropDownList throws when more than
                    // one item is marked selected.
                    dropdown.SelectedIndex = -1;
                    li.Selected = true;
                    break;
                }
            }
        }

        /// <summary>
        /// Runs the category query again and checks whether the chosen category's topic has
        /// individualLanguage = 1.
        /// </summary>
        private bool IsIndividualLanguage()
        {
            DataTable dt = GetCategoryTopics().Tables[0];

            if (dt != null)
            {
                // SelectedCatTopic is placed directly into the DataTable filter expression.
                DataRow[] drs = dt.Select(string.Format(
                    "categories_topics_id = {0} AND individualLanguage= 1", SelectedCatTopic));
                if (drs.Length != 0) return true;
                else return false;
            }
            else return false;
        }

        /// <summary>
        /// Maps SelectedLanguage to its display name, or "" when the current language list has no
        /// such id.
        /// </summary>
        private string GetLanguageName()
        {
            DataSet ds = GetLanguageList();
            DataTable dt = ds.Tables[0];

            DataRow[] drs = dt.Select(string.Format(
                "_CUB_LANGUAGES_ID = '{0}'", SelectedLanguage));

            if (drs.Length != 0)
                return drs[0]["fullname"].ToString();
            else
                return string.Empty;
        }

        /// <summary>
        /// Matches by language name because the procedure's rows carry languagename; an unknown
        /// language always yields false.
        /// </summary>
        private bool CatTopicContainLanguage(DataTable catTopic)
        {
            string strKey = GetLanguageName();

            if (strKey != string.Empty)
            {
                DataRow[] drs = catTopic.Select(string.Format(
                "languagename = '{0}'", strKey));

                if (drs.Length != 0)
                    return true;
            }

            return false;
        }
    }
}
