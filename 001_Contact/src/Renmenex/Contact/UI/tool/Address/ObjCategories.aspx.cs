/*
 * Drives a page that sets how one object's categories are combined and which recipients it
 * reaches. Page_Load loads the current user, the UI labels and the object named by the Obj_id
 * query value, then branches on whether that object's class is Newsletter. Only the newsletter
 * branch shows the AND/OR category relation, the additional selection definition and the send
 * option. On postback that branch saves the relation for each posted category and the selection
 * definition, then re-reads control state. Every request ends by configuring Categories1 with the
 * object id and listing recipient counts per language, which relies on DefID having been set
 * earlier in Page_Load.
 */
namespace Renmenex.Contact.UI.tool.Address
{
    using System;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using Renmenex.ContentUpdate;
    using System.Data.SqlClient;
    using Renmenex.Contact.UI.Address.controls;


    public partial class ObjCategories : System.Web.UI.Page
    {
        #region Variables
        /// <summary>
        /// Object id kept as text. Page_Load and CheckToShowAddNewCategoriesButton both parse it
        /// with int.Parse, so a non-numeric value makes Page_Load throw, while the button check
        /// catches the error and returns false.
        /// </summary>
        protected string ObjID;
        /// <summary>
        /// Selection definition id parsed from the SelectDefReference property. It stays 0 when the
        /// object is not a newsletter, when NLAdditionalSelection is not "1", or when the property
        /// is not numeric, and GetNumOfRecipient passes it on as it is.
        /// </summary>
        protected int DefID = 0;
        /// <summary>
        /// Loaded in Page_Load. The helpers below read its Id, Properties, Parent or Languages, so
        /// they must run after that load.
        /// </summary>
        protected Obj newsletter = new Obj();
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// Stays 0 when reading UILanguageId throws, and the labelling then uses language 0.
        /// </summary>
        protected int MaskLanguage;
        /// <summary>
        /// Loaded at the start of Page_Load. Its SelectionDefinition and AdditionalSelection values
        /// decide whether the selection definition control may be shown at all.
        /// </summary>
        private User currentUser = new User();
        #endregion

        #region Page Control
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl cssNewsletter; 
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl newsletterCategoryHeader;
        protected global::System.Web.UI.WebControls.Literal ltNewsletterCategory;
        protected global::System.Web.UI.WebControls.Literal ltNumOfRecipients;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl recipientNumbers;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl dimensionRelation;
        protected global::System.Web.UI.WebControls.Literal dimensionRelationLabel;
        protected global::System.Web.UI.WebControls.RadioButton rbDimensionAnd;
        protected global::System.Web.UI.WebControls.RadioButton rbDimensionOr;
        protected global::System.Web.UI.WebControls.CheckBox cbDimensionRelation;
        protected global::Renmenex.Contact.UI.Address.controls.NewsletterCategories Categories1;
        protected NewsletterDefinitionSelection newsletterDefinition;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl divSendOption;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl hedSendOption;
        protected global::System.Web.UI.WebControls.CheckBox chkNotSendWithoutIndContent;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblNotSendWithoutIndContent;
        protected global::System.Web.UI.WebControls.Button SaveButton;
        protected global::System.Web.UI.WebControls.Button CloseButton;
        protected Button btnAddNewCategories;
        #endregion

        #region Events
        protected void Page_Load(object sender, EventArgs e)
        {
            currentUser.Load(Identity.ContactId);

            // Any failure reading the UI language is swallowed, so the page still renders with
            // language 0.
            try
            {
                MaskLanguage = Identity.UILanguageId;
            }
            catch { }

            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            // Must run after CULabelling is created, and before the first-load branch copies the
            // radio labels into cbDimensionRelation.
            Labelling();

            if (Request.QueryString["Obj_id"] != null)
            {
                ObjID = Request.QueryString["Obj_id"];
            }
            else
            {
                // Without an Obj_id in the query string the page falls back to a fixed object id.
                ObjID = "11";
            }

            btnAddNewCategories.Text = CULabelling.getString("AddNewCategoriesButtonLabel");
            // This check runs before newsletter is loaded, so it builds its own Obj from ObjID.
            if (CheckToShowAddNewCategoriesButton())
            {
                btnAddNewCategories.Visible = true;
            }
            else
            {
                btnAddNewCategories.Visible = false;
            }

            newsletter.Load(int.Parse(ObjID));

            // Only objects of the Newsletter class get the relation, selection definition and send
            // option controls. Any other class hides the send option and the cssNewsletter
            // element.
            if (newsletter.ClassId == (int)TargetObject.Newsletter)
            {
                #region 有個別化內容的電子報
                // 有個別化內容的電子報

                if (Utility.GetSettingValue("NLIndivContent") == "1" && isIndividualContentActivated(newsletter.Id))
                {
                    // Shown only when NLIndivContent is "1" and the stored procedure reports a
                    // positive count. The setting is tested first, so the database call is skipped
                    // when the setting is off.
                    divSendOption.Visible = true;
                }
                else
                {
                    divSendOption.Visible = false;
                }


                newsletterCategoryHeader.Visible = true;
                // Made visible here, but loadNewsletterCategoryConditionLayout runs next and may
                // hide it again or choose between the checkbox and the radio pair.
                dimensionRelation.Visible = true;

                // AND / OR condition on Eblast level
                loadNewsletterCategoryConditionLayout();

                // The definition control shows only when NLAdditionalSelection is "1" and
                // SelectDefReference parses as an integer; that parse also fills DefID. Example:
                // setting "1" and reference "42" give DefID 42 and a visible control, while
                // setting "0" skips the parse and DefID stays 0.
                if (Utility.GetSettingValue("NLAdditionalSelection") != "1" || !int.TryParse(newsletter.Properties["SelectDefReference"].Value, out DefID))
                {
                    //if add selection definition is not checked
                    newsletterDefinition.Visible = false;
                }
                else
                {
                    newsletterDefinition.Visible = true;
                }

                // Independently of the settings, the user needs the SelectionDefinition right and
                // a non-zero AdditionalSelection, or the control is hidden again.
                if (!currentUser.SelectionDefinition || currentUser.AdditionalSelection == 0)
                {
                    newsletterDefinition.Visible = false;
                }


                // Saving happens on every postback, whatever control caused it.
                if (this.Page.IsPostBack)
                {
                    // 儲存 分類關係條件
                    string andValue = "";
                    // Any state other than a checked And radio is saved as "0".
                    if (rbDimensionAnd.Checked)
                        andValue = "1";
                    else
                        andValue = "0";

                    // Read straight from the posted form as a comma-separated list of ids. When
                    // the field is absent or empty, saveDimensionCondition saves nothing.
                    string strCategoryIDs = Request.Form["DimensionID"];
                    saveDimensionCondition(andValue, strCategoryIDs);

                    // 儲存additional selection
                    string strDefinition = newsletterDefinition.criteriaValues.Text;
                    // Saved only when the user has the right and the control is still visible
                    // after the checks above. It is stored against the SelectDefReference property
                    // text, not against DefID.
                    if (currentUser.SelectionDefinition && newsletterDefinition.Visible)
                    {
                        NL_SelectionDefinition.saveFromJson(newsletter.Id, newsletter.Properties["SelectDefReference"].Value, strDefinition);
                    }
                }


                if (!this.Page.IsPostBack)
                {
                    // 回傳時應該不要壓掉原來的值之後存檔才正確
                    // 關係條件 And / or
                    if (getDimensionCondition() == "1")
                    {
                        // getDimensionCondition returns "0" when no row exists, so an object with
                        // no stored category condition starts on OR.
                        rbDimensionAnd.Checked = true;
                        // The checkbox only displays the current relation, and it takes the
                        // radio's label text that Labelling set earlier.
                        cbDimensionRelation.Text = rbDimensionAnd.Text;
                    }
                    else
                    {
                        rbDimensionOr.Checked = true;
                        cbDimensionRelation.Text = rbDimensionOr.Text;
                    }

                    // Checked and disabled, so the checkbox layout shows the relation read-only.
                    cbDimensionRelation.Checked = true;
                    cbDimensionRelation.Enabled = false;

                    // Only the exact value "1" counts as checked; an empty or any other value
                    // leaves the box unchecked.
                    chkNotSendWithoutIndContent.Checked = (newsletter.Properties["NotSendWithoutIndContent"].Value == "1");
                }
                else
                {
                    // 回傳時在checkbox disable的情況下post不會有資料回傳因此無法判斷是真的unchecked或裡頭根本是空的，
                    // 因此需判斷key裏是否有這欄來看他有沒有本來就是空的...才能判斷出什麼是checked、什麼是unchecked
                    if (Request.Form["chkNotSendWithoutIndContent"] != null)
                        newsletter.Properties["NotSendWithoutIndContent"].Value = "1";
                    else
                        newsletter.Properties["NotSendWithoutIndContent"].Value = "";

                    // The posted value is first written into the newsletter's property, and the
                    // checkbox is then set from that property, so both agree for the rest of the
                    // request.
                    chkNotSendWithoutIndContent.Checked = (newsletter.Properties["NotSendWithoutIndContent"].Value == "1");
                }


                Categories1.IsNewsletter = true;
                #endregion
            }
            else
            {
                #region  一般的電子報
                // 一般的電子報

                divSendOption.Visible = false;

                Categories1.IsNewsletter = false;
                cssNewsletter.Visible = false;
                #endregion
            }


            // Categories1 is configured on every request, postbacks included, as a non-admin view
            // with contact "0" and the current object id.
            Categories1.Admin = false;
            Categories1.ContactID = "0";
            Categories1.ObjID = ObjID;

            // Runs last, so it sees the DefID worked out in the newsletter branch.
            GetNumOfRecipient();
        }
        #endregion

        /// <summary>
        /// Returns true only when the current contact's AddNewCategories value parses as a boolean
        /// true and the object's Categories property is exactly 2. A missing contact row leaves the
        /// flag false, and any exception yields false, such as a non-numeric ObjID or a column
        /// value that bool.Parse rejects, for example "1". Example: "True" with Categories "2"
        /// gives true; "True" with "1" gives false.
        /// </summary>
        public bool CheckToShowAddNewCategoriesButton()
        {
            try
            {
                bool addNewCategoriesFlag = false;

                //SQL判斷是否有權限使用此功能與管理者權限
                string sql = "SELECT TOP 1 AddNewCategories FROM CU_CONTACT WHERE contact_id = @contact_id";
                SqlParameter[] param = new SqlParameter[1];
                param[0] = new SqlParameter("@contact_id", Identity.ContactId);
                string result = DB.ExecuteScalar(sql, param);

                if (result != null)
                {
                    addNewCategoriesFlag = bool.Parse(result);
                }

                int categoriesAdmin = 0;
                Obj newslLetterObj = new Obj(int.Parse(ObjID));
                if (newslLetterObj != null)
                {
                    categoriesAdmin = int.Parse(newslLetterObj.Properties["Categories"].Value.ToString());
                }

                if (addNewCategoriesFlag && categoriesAdmin == 2)
                {
                    return true;
                }

                return false;
            }
            catch (Exception ex)
            {
                return false;
            }
        }

        #region Private Mehtods
        /// <summary>
        /// Fills static control text from the labelling resources.
        /// </summary>
        private void Labelling()
        {
            hedSendOption.InnerHtml = CULabelling.getString("NewsletterSendingOptionLabel");
            lblNotSendWithoutIndContent.InnerText = CULabelling.getString("NotSendWithoutIndContentLabel");
            SaveButton.Text = CULabelling.getString("SaveButton");
            CloseButton.Text = CULabelling.getString("CloseButton");
            dimensionRelationLabel.Text = CULabelling.getString("CategoryGroupLabel");
            rbDimensionOr.Text = CULabelling.getString("OrLabel");
            rbDimensionAnd.Text = CULabelling.getString("AndLabel");
            ltNewsletterCategory.Text = CULabelling.getString("NewsletterCategoryLabel");
        }

        private void saveDimensionCondition(string relation, string categoryIDs)
        {
            if (!String.IsNullOrEmpty(relation) && !String.IsNullOrEmpty(categoryIDs))
            {
                string[] arrCategoryID = categoryIDs.Split(",".ToCharArray());
                foreach (string cat_id in arrCategoryID)
                {
                    // Parameters
                    SqlParameter[] param = new SqlParameter[3];
                    param[0] = new SqlParameter("@fk_obj_id", newsletter.Id);
                    param[1] = new SqlParameter("@and", relation);
                    param[2] = new SqlParameter("@categoryID", cat_id);

                    DB.ExecuteNonQuerySP("udsp_NL_Save_Categories_Condition", param);
                }
            }
        }

        /// <summary>
        /// Returns the AndCondition of the first category row the query yields for this object as
        /// text, or "0" when there is none. Page_Load treats only "1" as AND.
        /// </summary>
        private string getDimensionCondition()
        {
            string and = "0";

            string sql = @"SELECT TOP 1 AndCondition
							FROM NL_OBJ_CATEGORIES
							WHERE fk_obj_id = @fk_obj_id";
            SqlParameter[] param = new SqlParameter[1];
            param[0] = new SqlParameter("@fk_obj_id", newsletter.Id);

            object result = DB.ExecuteScalar(sql, param);
            if (result != null)
            {
                and = result.ToString();
            }

            return and;
        }

        /// <summary>
        /// Runs the setting procedure for the loaded newsletter's id and returns true only for a
        /// positive count. A null result gives false, and the cast expects the scalar to be a boxed
        /// int.
        /// </summary>
        private bool isIndividualContentActivated(int newsletter_id)
        {
            object indivContent = DB.GetScalar("exec udsp_NL_Get_IndividualContent_Setting " + newsletter.Id.ToString());
            if (indivContent != null)
            {
                int count = (int)indivContent;
                if (count > 0) return true;
            }
            return false;
        }

        /// <summary>
        /// Picks the relation layout from the parent's class and the NLCategoryCondition setting.
        /// Under a Rubric parent, "1" shows the editable radio pair and any other value hides the
        /// whole block. Under any other parent, "1" shows the read-only checkbox, "2" shows the
        /// radio pair, and anything else hides the block.
        /// </summary>
        private void loadNewsletterCategoryConditionLayout()
        {
            if (newsletter.Parent.ClassId == (int)CUClass.Rubric)
            {
                if (Utility.GetSettingValue("NLCategoryCondition") == "1")
                {
                    cbDimensionRelation.Visible = false;
                    rbDimensionOr.Visible = true;
                    rbDimensionAnd.Visible = true;
                }
                else
                {
                    dimensionRelation.Visible = false;
                }
            }
            else
            {
                if (Utility.GetSettingValue("NLCategoryCondition") == "1")
                {
                    cbDimensionRelation.Visible = true;
                    rbDimensionOr.Visible = false;
                    rbDimensionAnd.Visible = false;
                }
                else if (Utility.GetSettingValue("NLCategoryCondition") == "2")
                {
                    cbDimensionRelation.Visible = false;
                    rbDimensionOr.Visible = true;
                    rbDimensionAnd.Visible = true;
                }
                else
                {
                    dimensionRelation.Visible = false;
                }
            }
        }

        /// <summary>
        /// Builds one HTML block per language of the newsletter. Each block shows the first three
        /// letters of the language name in upper case and the recipient count for this object,
        /// DefID, that language and the user's role. Example: a language named "English" is shown
        /// as ENG. A name shorter than three characters makes Substring throw.
        /// </summary>
        public void GetNumOfRecipient()
        {
            string numOfRecipient = "";
            foreach (Renmenex.ContentUpdate.Language lang in (Renmenex.ContentUpdate.CUCollection)newsletter.Languages)
            {
                numOfRecipient += String.Format("<div class='recipient-numbers'><span class='label'>{0} ({1})</span> <span class='number'>&nbsp;{2}&nbsp;</span></div>", CULabelling.getString("NumOfRecipientsLasbel"), lang.Name.Substring(0, 3).ToUpper(), NL_SelectionDefinition.getNumberOfRecipient(newsletter.Id, DefID, lang.Id, Identity.RoleId));
            }
            ltNumOfRecipients.Text = numOfRecipient;
        }
        #endregion

        /// <summary>
        /// Redirects to the editor form with type=1 and the URL-encoded obj_id. Without obj_id in
        /// the query string the click does nothing.
        /// </summary>
        protected void btnAddNewCategories_Click(object sender, EventArgs e)
        {
            if (Request.QueryString["obj_id"] != null)
            {
                Response.Redirect("~/tool/Address/ObjCategoriesEditorForm.aspx?type=1&obj_id=" + HttpUtility.UrlEncode(Request.QueryString["obj_id"]));
            }
        }
    }
}
