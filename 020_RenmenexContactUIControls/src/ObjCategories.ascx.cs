/*
 * Renders the category and topic choices of a contact form as HTML inputs, built from nested
 * repeaters. InitCategories reads the session selection, the form container's parent category and
 * the posted CatTopicsID list, then binds the category repeater and a hidden-topic repeater. Each
 * category item binds a first-level topic repeater, each first-level topic may bind a second-level
 * one, and topics with individual languages bind a language repeater. These handlers run nested
 * and share the fields i, CUTopicsLevel1, CUTopicsLevel2, CurrentCatTopicID, dtLanguages and
 * listCat. Each rendered topic or topic-language pair is also recorded in CurrentVisibleCatTopic,
 * which CurrentCatTopicIdList later flattens into a comma list.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Collections.Specialized;
using System.Collections.Generic;
using System.Text;

using Microsoft.ApplicationBlocks.Data;

using Renmenex.ContentUpdate;
using Renmenex.Contact;

namespace Renmenex.Contact.UI.Controls
{
    /// <summary>
    /// The host sets FormLang, FormLabel, ContactID, CatTopicsID and the flags before calling
    /// InitCategories. FormLabel must parse as an integer because it is passed through
    /// Convert.ToInt32. ContactID must be empty or numeric.
    /// </summary>
    public class ObjCategories : System.Web.UI.UserControl
    {
        #region Fields
        /// <summary>
        /// Category list bound to CategoriesRepeater. Nested handlers index it with the field i to
        /// reach the category whose topics are binding.
        /// </summary>
        protected CategoriesTopics CUCategories;
        /// <summary>
        /// Rebuilt for each category item. The first-level handler reads it while the inner
        /// repeater binds, before the next category item replaces it.
        /// </summary>
        protected CategoriesTopics CUTopicsLevel1;
        /// <summary>
        /// Rebuilt for each first-level topic and read by the second-level handler during that
        /// topic's inner DataBind.
        /// </summary>
        protected CategoriesTopics CUTopicsLevel2;
        /// <summary>
        /// Topics of the contact and form label that are posted back only as hidden CatTopicID
        /// inputs.
        /// </summary>
        protected CategoriesTopics CUHiddenTopics;

        protected Repeater CategoriesRepeater;
        protected Repeater HiddenTopicRepeater;

        public int FormLang = 0;
        /// <summary>
        /// Forms the container name "customeradvisor_k_" + FormLabel and is also converted to an
        /// int for the CategoriesTopics constructors.
        /// </summary>
        public string FormLabel;

        /// <summary>
        /// An empty string selects the new-contact queries and constructors. Any other value is
        /// converted to an int.
        /// </summary>
        public string ContactID;
        /// <summary>
        /// Comma list of posted category-topic ids. On postback these decide which topics are
        /// ticked.
        /// </summary>
        public string CatTopicsID = "";
        /// <summary>
        /// Keyed by category-topic id. An empty value forces a non-individual topic to be checked.
        /// A non-empty value is a comma list of language ids that the language repeater ticks.
        /// </summary>
        public NameValueCollection CategoryColection = new NameValueCollection();

        private DataTable mCurrentVisibleCatTopic = null;
        /// <summary>
        /// Created lazily with seven untyped, and therefore string, columns. Assigning null makes
        /// the next get start a fresh empty table.
        /// </summary>
        public DataTable CurrentVisibleCatTopic
        {
            get
            {
                if (mCurrentVisibleCatTopic == null)
                {
                    mCurrentVisibleCatTopic = new DataTable();
                    mCurrentVisibleCatTopic.Columns.Add("categories");
                    mCurrentVisibleCatTopic.Columns.Add("categories_topics_id");
                    mCurrentVisibleCatTopic.Columns.Add("topics");
                    mCurrentVisibleCatTopic.Columns.Add("languageid");
                    mCurrentVisibleCatTopic.Columns.Add("languagename");
                    mCurrentVisibleCatTopic.Columns.Add("checked");
                    mCurrentVisibleCatTopic.Columns.Add("individuallanguage");
                }

                return mCurrentVisibleCatTopic;
            }
            set
            {
                mCurrentVisibleCatTopic = value;
            }
        }

        /// <summary>
        /// Set by InitCategories from CatTopicsID, with empty entries dropped, so ",5,,7" gives
        /// ["5","7"].
        /// </summary>
        private string[] CatTopics;

        /// <summary>
        /// When true, ticked boxes render disabled. A hidden CatTopicID input repeats their value,
        /// because browsers do not post disabled inputs.
        /// </summary>
        public bool DisabledChecked;
        /// <summary>
        /// When true, unticked boxes render disabled. On postback a missing id then does not clear
        /// a stored tick.
        /// </summary>
        public bool DisabledUnChecked;

        /// <summary>
        /// Index of the current category item. The topic handlers declare their own local i and
        /// reach the category through this.i.
        /// </summary>
        protected int i;

        /// <summary>
        /// Table returned by the latest GetLanguages call. RepeaterListLanguages_ItemDataBound
        /// reads its rows by item index, so it must be the table just bound.
        /// </summary>
        private DataTable dtLanguages = null;

        /// <summary>
        /// Makes ids in the session "selection" list tick their topics, and gives the list the
        /// CategoriesRight class.
        /// </summary>
        public bool bUseSession = false;
        /// <summary>
        /// Each matching id is removed once it ticks a topic, so one occurrence ticks at most one
        /// topic item.
        /// </summary>
        private List<string> listCat;

        protected bool Level1Visible;
        protected bool Level2Visible;

        /// <summary>
        /// Holds the UI language id as text once Page_Load succeeds. It stays "0" if reading it
        /// throws.
        /// </summary>
        private string MaskLanguage = "0";

        /// <summary>
        /// Set by a topic handler just before its language repeater binds. The language handler
        /// uses it to name and classify that topic's language checkboxes.
        /// </summary>
        private string CurrentCatTopicID = string.Empty;
        private string CurrentCatTopicName = string.Empty;
        /// <summary>
        /// Collects "[name]" for each language checkbox group rendered. The substring test keeps
        /// each name from being added twice.
        /// </summary>
        protected string LangFormName = string.Empty;

        /// <summary>
        /// 父节点分类 ID
        /// </summary>
        public int ParentCategoryId = 0;

        /// <summary>
        /// 包含父分类的分类主题 ID
        /// </summary>
        private Dictionary<int, string> CategoryTopicWithParents = new Dictionary<int, string>();

        /// <summary>
        /// When true, a "none of these" item with id 0 is inserted at the top of the parent
        /// category's first-level topics.
        /// </summary>
        public bool ForNlRegInternal
        { get; set; }

        #endregion
        #region Methods
        /// <summary>
        /// Any exception from reading the UI language is swallowed, leaving MaskLanguage at its
        /// default.
        /// </summary>
        protected void Page_Load(Object sender, EventArgs e)
        {
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Init CategoriesControl
        /// <para>CatTopicsID:                       the ID of the selected CategoryItem</para>
        /// <para>bUseSession:                       the checkbox of the right side must be "checked" or not</para>
        /// </summary>
        public void InitCategories()
        {
            // A freshly created list is not written back to Session, so its removals have no
            // lasting effect.
            if (Session["selection"] != null)
                listCat = (List<string>)Session["selection"];
            else
                listCat = new List<string>();

            // Loads the form's container to read advisor_catidparent. If that value does not
            // parse, ParentCategoryId is 0 and parent-dependent rendering is off.
            Container c = new Container();
            c.LoadByName("customeradvisor_k_" + FormLabel);
            c.LanguageCode = FormLang;

            // get the child node belong to the parent category
            int.TryParse(c.Fields["advisor_catidparent"].Value, out ParentCategoryId);

            // Maps each category-topic id to its parent ids joined by "|". The first-level handler
            // writes these into data-parent-category-id.
            CategoryTopicWithParents = CategoriesTopics.GetCategoryTopicWithParents(ParentCategoryId, "|");

            CatTopics = CatTopicsID.Split(new Char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);

            // DataBind runs CategoriesRepeater_ItemDataBound for every category, and each item
            // binds its topic repeaters. CatTopics, listCat and ParentCategoryId must therefore be
            // set first.
            CUCategories = new CategoriesTopics(FormLang);
            CategoriesRepeater.DataSource = CUCategories;
            CategoriesRepeater.DataBind();

            // A new contact uses id 0. Otherwise ContactID and FormLabel are converted to ints for
            // the hidden-topic query.
            CUHiddenTopics = new CategoriesTopics((ContactID == string.Empty) ? 0 : Convert.ToInt32(ContactID), Convert.ToInt32(FormLabel));
            HiddenTopicRepeater.DataSource = CUHiddenTopics;
            HiddenTopicRepeater.DataBind();
        }

        #region ItemDataBound
        /// <summary>
        /// Writes the list's opening and closing markup on header and footer. For each category it
        /// writes the title and binds the first-level topics, or hides the item when it has no
        /// topics.
        /// </summary>
        protected void CategoriesRepeater_ItemDataBound(Object sender, RepeaterItemEventArgs e)
        {
            // Stored in the field rather than a local so the nested topic handlers can reach the
            // category through this.i.
            i = e.Item.ItemIndex;

            Literal CategoryTitle = (Literal)e.Item.FindControl("CategoryTitle");

            if (e.Item.ItemType == ListItemType.Header)
            {
                Literal CategoryClassOL = (Literal)e.Item.FindControl("CategoryClassOL");
                if (CategoryClassOL != null)
                {
                    // Parent-dependent forms wrap the list in a fieldset. Otherwise the session
                    // flag picks the CategoriesRight class, and the Categories class is the
                    // fallback.
                    if (IsParentDependence())
                    {
                        CategoryClassOL.Text = string.Format("<div class='ConContent'><fieldset><ol>");
                    }
                    else if (bUseSession)
                    {
                        CategoryClassOL.Text = "<ol class=\"CategoriesRight\">";
                    }
                    else
                    {
                        CategoryClassOL.Text = "<ol class=\"Categories\">";
                    }
                }
            }
            else if (e.Item.ItemType == ListItemType.Footer)
            {
                Literal CategoryClassOLEndling = (Literal)e.Item.FindControl("CategoryClassOLEndling");
                if (CategoryClassOLEndling != null)
                {
                    // Closes the same wrappers the header opened, so both branches must follow the
                    // same IsParentDependence test.
                    if (IsParentDependence())
                    {
                        CategoryClassOLEndling.Text = "</ol></fieldset></div>";
                    }
                    else
                    {
                        CategoryClassOLEndling.Text = "</ol>";
                    }
                }
            }
            else if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
            {
                if (90 == CUCategories[i].CategoryID) // ✅ 绅士宣言选项在这里显示。
                {
                    // 此处只针对NLReg进行处理
                    string params_ = Request.Url.AbsoluteUri.ToString();
                    // Returning here leaves this category with no title and no bound topics. Its
                    // repeater item still renders, though, because Visible is not cleared.
                    if (0 < params_.IndexOf("nlreg.aspx"))
                        return;
                }

                // With a contact, the seven-argument overload also receives the
                // internal-registration flag twice. Without a contact, the four-argument overload
                // is used.
                if (ContactID != string.Empty)
                {
                    CUTopicsLevel1 = new CategoriesTopics(FormLang, Convert.ToInt32(FormLabel), CUCategories[i].CategoryID, 0, Convert.ToInt32(ContactID),IsInternalRegistration(),IsInternalRegistration());
                }
                else
                {
                    CUTopicsLevel1 = new CategoriesTopics(FormLang, Convert.ToInt32(FormLabel), CUCategories[i].CategoryID, 0);
                }

                // The same container InitCategories loaded is reloaded here for each category to
                // read the label texts.
                Container c = new Container();
                c.LoadByName("customeradvisor_k_" + FormLabel);
                c.LanguageCode = FormLang;

                // 分类父节点，依赖父分类时为分类文字，否则就是 category 文本
                if (IsParentDependence())
                {
                    // 如果是父节点分类的ID
                    if (CUCategories[i].CategoryID == ParentCategoryId)
                        CategoryTitle.Text = string.Format("<label>{0}</label>", c.Fields["advisor_catnameparent"].Value);
                    else
                        CategoryTitle.Text = string.Format("<label>{0}</label>", c.Fields["advisor_catnamechild"].Value);
                }
                else if (CUCategories[i].CategoryTitle)
                {
                    // Without parent dependence, an h4 heading is written only for categories
                    // whose CategoryTitle flag is set. Otherwise the title stays empty.
                    CategoryTitle.Text = "<h4>" + CUCategories[i].Category + "</h4>";
                }

                // 分类主题 → 动态创建 HTML
                if (CUTopicsLevel1.Count > 0)
                {
                    // Binding this repeater runs TopicsRepeaterLevel1_ItemDataBound for each topic
                    // while CUTopicsLevel1 and the field i still refer to this category.
                    Repeater TopicsRepeaterLevel1 = (Repeater)e.Item.FindControl("TopicsRepeaterLevel1");

                    TopicsRepeaterLevel1.DataSource = CUTopicsLevel1;

                    // 在新注册页面，想把对应父节点下面的 noLableInternal（文字：「以上都不是」）显示在注册页面
                    if (ForNlRegInternal && CUTopicsLevel1.CategoryID == ParentCategoryId)
                    {
                        // The item is inserted after DataSource is assigned but before DataBind,
                        // into the same list object, so it renders. Its id 0 makes the topic
                        // handler return before building second-level topics.
                        CUTopicsLevel1.Insert(0, new CategoriesTopic() { CategoryTopicID = 0, Topic = c.Fields["advisor_NoLabelText"].Value, TopicTitle = string.Empty, CategoryID = ParentCategoryId, TopicChecked = false });
                    }

                    TopicsRepeaterLevel1.DataBind();
                    TopicsRepeaterLevel1.Visible = true;
                }
                else
                {
                    e.Item.Visible = false; // 如果一个父节点下一个分类主题也没有，那么就把对应的父节点文字也不要显示。
                }
            }
        }

        /// <summary>
        /// Renders one first-level topic as a checkbox or radio, records it in
        /// CurrentVisibleCatTopic and binds its second-level topics. The checked state is settled
        /// in order: nlreg reset, posted ids, session list, then CategoryColection.
        /// </summary>
        protected void TopicsRepeaterLevel1_ItemDataBound(Object sender, RepeaterItemEventArgs e)
        {
            int i = e.Item.ItemIndex;

            Literal Topic1 = (Literal)e.Item.FindControl("Topic1");
            Literal TopicTitle1 = (Literal)e.Item.FindControl("TopicTitle1");
            Literal Topic1Text = (Literal)e.Item.FindControl("Topic1Text");
            Literal TopicHiddenLevel1 = (Literal)e.Item.FindControl("TopicHiddenLevel1");

            if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
            {
                string sLanguageVisibleStyle = "";
                string sIndividualLanguageClass = "";
                // A topic with individual languages gets a hidden checkbox with class cat_<id> and
                // one language checkbox per language. It adds one record per language. Other
                // topics add a single record with languageid "-1".
                if (CUTopicsLevel1[i].IndividualLanguage)
                {
                    // Must be set before RepeaterListLanguages binds, because the language handler
                    // reads it to name its inputs.
                    CurrentCatTopicID = CUTopicsLevel1[i].CategoryTopicID.ToString();
                    CurrentCatTopicName = CUTopicsLevel1[i].Topic;

                    sLanguageVisibleStyle = "style=\"display:none\"";
                    sIndividualLanguageClass = "class=\"cat_" + CUTopicsLevel1[i].CategoryTopicID + "\"";

                    Repeater RepeaterListLanguages = (Repeater)e.Item.FindControl("RepeaterListLanguages");
                    if (RepeaterListLanguages != null)
                    {
                        // Also sets dtLanguages, which the language handler indexes while this
                        // DataBind runs.
                        DataTable dt = GetLanguages(CUTopicsLevel1[i].TopicID);
                        RepeaterListLanguages.DataSource = dt;
                        RepeaterListLanguages.DataBind();

                        foreach (DataRow r in dt.Rows)
                        {
                            DataRow row = CurrentVisibleCatTopic.NewRow();
                            row["categories"] = CUTopicsLevel1[i].Category;
                            row["categories_topics_id"] = CUTopicsLevel1[i].CategoryTopicID.ToString();
                            row["topics"] = CUTopicsLevel1[i].Topic;
                            row["languageid"] = r["_CUB_LANGUAGES_ID"].ToString();
                            row["languagename"] = r["fullname"].ToString();
                            row["checked"] = r["checked"].ToString();
                            row["individuallanguage"] = CUTopicsLevel1[i].IndividualLanguage.ToString();
                            CurrentVisibleCatTopic.Rows.Add(row);
                        }
                    }
                }
                else
                {
                    // For example, topic 12, not ticked, adds the row categories, "12", topic
                    // name, "-1", "", "False", "False".
                    DataRow row = CurrentVisibleCatTopic.NewRow();
                    row["categories"] = CUTopicsLevel1[i].Category;
                    row["categories_topics_id"] = CUTopicsLevel1[i].CategoryTopicID.ToString();
                    row["topics"] = CUTopicsLevel1[i].Topic;
                    row["languageid"] = "-1";
                    row["languagename"] = "";
                    row["checked"] = CUTopicsLevel1[i].TopicChecked.ToString();
                    row["individuallanguage"] = CUTopicsLevel1[i].IndividualLanguage.ToString();
                    CurrentVisibleCatTopic.Rows.Add(row);
                }

                // Built here but bound only further down, and only when the topic id is not 0 and
                // the list is not empty.
                if (ContactID != string.Empty)
                    CUTopicsLevel2 = new CategoriesTopics(FormLang, Convert.ToInt32(FormLabel), CUCategories[this.i].CategoryID, CUTopicsLevel1[i].TopicID, Convert.ToInt32(ContactID));
                else
                    CUTopicsLevel2 = new CategoriesTopics(FormLang, Convert.ToInt32(FormLabel), CUCategories[this.i].CategoryID, CUTopicsLevel1[i].TopicID);


                if (CUTopicsLevel1[i].TopicTitle != string.Empty)
                {
                    TopicTitle1.Text = "<h4>" + CUTopicsLevel1[i].TopicTitle + "</h4>";
                }
                string params_ = Request.Url.AbsoluteUri.ToString();
                // On nlreg postbacks, the stored tick is cleared so that only the posted ids and
                // the session list can tick the topic again.
                if (IsPostBack && 0 < params_.IndexOf("nlreg.aspx")) // 新注册页面的绅士宣言在Session中没有清除。
                {
                    CUTopicsLevel1[i].TopicChecked = false;
                }
                // On postback a posted id always ticks the topic. An id that was not posted clears
                // the tick only when neither disabled mode is on and the form is not
                // parent-dependent.
                if (this.Page.IsPostBack)
                {
                    // 当页面是回传的情况,如果选中则勾选,否则取消勾选
                    if (Array.IndexOf(CatTopics, CUTopicsLevel1[i].CategoryTopicID.ToString()) >= 0)
                        CUTopicsLevel1[i].TopicChecked = true;
                    else
                    {
                        // In disabled modes, an unposted id keeps its stored state, because
                        // disabled inputs are never posted.
                        if (!DisabledChecked && !DisabledUnChecked)
                        {
                            if (!IsParentDependence())
                                // 原因 : 编辑时选中以后，输入数据，过程中发现未选中的数据，然后再选中，回传时
                                //        其内容中使用原始的条件进行验证时，选中的数据被无情的删除掉了。
                                CUTopicsLevel1[i].TopicChecked = false;
                        }
                    }
                }

                // Runs after the postback rules, so a session id can tick a topic that the
                // postback left unticked.
                if (bUseSession)
                {
                    if (listCat.IndexOf(CUTopicsLevel1[i].CategoryTopicID.ToString()) >= 0)
                    {
                        CUTopicsLevel1[i].TopicChecked = true;
                        listCat.Remove(CUTopicsLevel1[i].CategoryTopicID.ToString());
                    }
                }

                // Becomes the attribute text placed inside the input. For example, a ticked topic
                // with DisabledChecked gives checked="checked" disabled="disabled" plus a hidden
                // input carrying its id.
                string Checked = "";
                if (CUTopicsLevel1[i].TopicChecked)
                {
                    Checked = "checked=\"checked\" ";
                    if (DisabledChecked)
                    {
                        // The hidden input posts the id under the same CatTopicID name that the
                        // disabled checkbox cannot post.
                        Checked += "disabled=\"disabled\"";
                        // 原因:禁用check以后，到底怎么提交回后台
                        TopicHiddenLevel1.Text = "<input type=\"hidden\" value=\"" + CUTopicsLevel1[i].CategoryTopicID.ToString() + "\" name=\"CatTopicID\" />";
                    }

                    // 内部注册情况下进行重复提交问题处理，原因：因为第一步操作允许进行重复提交，所以导致此处的TopicHiddenLevel1为空而出错
                    // 重复提交场景分析 =====================================================================
                    // ①第一次没有勾选，提交，则CheckedTrue中不会生成HiddenField
                    // ②再或者，没有勾选，提交后没有任何问题，然后第一步操作提交则会提交2次
                    //    此时CatTopicID会出现重复数据，因此需要将显示的HiddenField去掉
                    // ======================================================================================
                    if (IsInternalRegistration())
                    {
                        // Internal registration empties the hidden input again, so that only the
                        // visible input posts this id.
                        TopicHiddenLevel1.Text = "";
                    }
                }
                else
                {
                    if (DisabledUnChecked) Checked = "disabled=\"disabled\"";
                }

                // A present key with an empty value overwrites Checked entirely. For example,
                // "checked=\"checked\" disabled=\"disabled\"" becomes plain "checked=\"checked\"
                // ". Individual-language topics are excluded because their value lists languages.
                if (CategoryColection != null && CategoryColection.Count > 0 && CategoryColection[CUTopicsLevel1[i].CategoryTopicID.ToString()] != null)
                {
                    if (CategoryColection[CUTopicsLevel1[i].CategoryTopicID.ToString()] == string.Empty && !CUTopicsLevel1[i].IndividualLanguage)
                    {
                        Checked = "checked=\"checked\" ";
                    }
                }

                // 只有内部的注册界面才允许后面的条目进行选择
                if (IsParentDependence())
                {
                    // On parent-dependent forms every topic stays clickable, even when a disabled
                    // flag is set.
                    Checked = Checked.Replace("disabled=\"disabled\"", "");
                }

                string labelItemsString = string.Empty;
                // Mandatory topics get a red-star span placed inside the label, before the topic
                // text.
                if (CUTopicsLevel1.IsMandatoryCategoryTopic(CUTopicsLevel1[i].CategoryTopicID))
                {
                    labelItemsString = "<span class=\"category-validation\">*</span>";
                }

                if (IsParentDependence() && CUTopicsLevel1[i].CategoryID == ParentCategoryId)
                {
                    // 如果是作为父节点的Category
                    Literal ltRadioClass = (Literal)e.Item.FindControl("ltRadioClass");
                    // Topics of the parent category are radios sharing the name CatTopicID, so
                    // only one can be chosen. The data-action attribute marks them as child
                    // filters.
                    ltRadioClass.Text = " class='radio'";
                    // Format slots: {0} is the category-topic id, {1} is the topic text and {2} is
                    // the checked or disabled attributes.
                    Topic1.Text = string.Format("<input type=\"radio\" data-action=\"filterChild\" id=\"cat{0}\" value=\"{0}\" {2} name=\"CatTopicID\" /><label for=\"cat{0}\">" + labelItemsString + "{1}</label>", CUTopicsLevel1[i].CategoryTopicID, CUTopicsLevel1[i].Topic, Checked);
                }
                else
                {
                    // Topics listed in CategoryTopicWithParents render with display:none and their
                    // parent ids. Checkbox format slots: {2} attributes, {3} parent ids, {4}
                    // data-checked marker, {5} inline style.
                    string parentCatTopicIds = string.Empty;

                    if (CategoryTopicWithParents.ContainsKey(CUTopicsLevel1[i].CategoryTopicID))
                    {
                        parentCatTopicIds = CategoryTopicWithParents[CUTopicsLevel1[i].CategoryTopicID];
                    }

                    // 修正后台选择的分类主题不在《NLCategoriesTopics》上生成CheckBox的问题
                    // ※原因：数据库中的数据状态不是1，而存储过程中又因为过滤所以未选择数据
                    string w_topicContainer = "<input type=\"checkbox\" class='filtered' style='{5}' data-parent-category-id='{3}' id=\"cat{0}\" value=\"{0}\" name=\"CatTopicID\" {2} {4} /><label for=\"cat{0}\">" + labelItemsString + "{1}</label>";
                    if (IsInternalRegistration())
                        Topic1.Text = string.Format(w_topicContainer, CUTopicsLevel1[i].CategoryTopicID, CUTopicsLevel1[i].Topic, Checked + sLanguageVisibleStyle + " " + sIndividualLanguageClass, parentCatTopicIds, CUTopicsLevel1[i].TopicChecked ? "data-checked='true'" : "", String.IsNullOrEmpty(parentCatTopicIds) ? "" : "display:none;");
                    else if (IsNLReg() && !string.IsNullOrEmpty(parentCatTopicIds))
                    {
                        // On nlreg, a child topic that has parents is dropped and its repeater
                        // item hidden. Topics without parents fall through to the plain checkbox.
                        Topic1.Text = "";// ✅ 在NLReg页面不显示子类。
                        e.Item.Visible = false;
                    }
                    else
                        Topic1.Text = string.Format(w_topicContainer, CUTopicsLevel1[i].CategoryTopicID, CUTopicsLevel1[i].Topic, Checked + sLanguageVisibleStyle + " " + sIndividualLanguageClass, parentCatTopicIds, CUTopicsLevel1[i].TopicChecked ? "data-checked='true'" : "", String.IsNullOrEmpty(parentCatTopicIds) ? "" : "display:none;");
                }

                // "&nbsp;" is stripped before the blank check, so text made only of non-breaking
                // spaces counts as empty.
                if (UtilCommon.IsSettingTrue("CategoryTextEditable") && CUTopicsLevel1[i].CategoryEditText && CUTopicsLevel1[i].ShowText && CUTopicsLevel1[i].TopicText.Replace("&nbsp;", "").Trim() != string.Empty)
                {
                    // Text made only of spaces or &nbsp; is not shown.
                    Topic1Text.Text = string.Format("<div class=\"TopicText\">{0}</div>", CUTopicsLevel1[i].TopicText);
                }

                if (CUTopicsLevel1[i].CategoryTopicID == 0)
                {
                    //For NoLabelText
                    return;
                }

                // The level-2 list was built above for this topic. Binding it runs
                // TopicsRepeaterLevel2_ItemDataBound.
                if (CUTopicsLevel2.Count > 0)
                {
                    Repeater TopicsRepeaterLevel2 = (Repeater)e.Item.FindControl("TopicsRepeaterLevel2");
                    TopicsRepeaterLevel2.DataSource = CUTopicsLevel2;
                    TopicsRepeaterLevel2.DataBind();
                    TopicsRepeaterLevel2.Visible = true;
                }
            }
        }

        /// <summary>
        /// Renders one second-level topic. It follows the first-level rules except that it always
        /// uses a checkbox, has no parent-dependence or nlreg handling, and never clears the hidden
        /// input.
        /// </summary>
        protected void TopicsRepeaterLevel2_ItemDataBound(Object sender, RepeaterItemEventArgs e)
        {
            int i = e.Item.ItemIndex;

            Literal Topic2 = (Literal)e.Item.FindControl("Topic2");
            Literal TopicTitle2 = (Literal)e.Item.FindControl("TopicTitle2");
            Literal Topic2Text = (Literal)e.Item.FindControl("Topic2Text");
            Literal TopicHiddenLevel2 = (Literal)e.Item.FindControl("TopicHiddenLevel2");

            if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
            {
                string sLanguageVisibleStyle = "";
                string sIndividualLanguageClass = "";
                if (CUTopicsLevel2[i].IndividualLanguage)
                {
                    CurrentCatTopicID = CUTopicsLevel2[i].CategoryTopicID.ToString();
                    CurrentCatTopicName = CUTopicsLevel2[i].Topic;

                    sLanguageVisibleStyle = "style=\"display:none\"";
                    sIndividualLanguageClass = "class=\"cat_" + CUTopicsLevel2[i].CategoryTopicID + "\"";

                    Repeater RepeaterListLanguages = (Repeater)e.Item.FindControl("RepeaterListLanguagesLevel2");
                    if (RepeaterListLanguages != null)
                    {
                        DataTable dt = GetLanguages(CUTopicsLevel2[i].TopicID);
                        RepeaterListLanguages.DataSource = dt;
                        RepeaterListLanguages.DataBind();

                        foreach (DataRow r in dt.Rows)
                        {
                            DataRow row = CurrentVisibleCatTopic.NewRow();
                            row["categories"] = CUTopicsLevel2[i].Category;
                            row["categories_topics_id"] = CUTopicsLevel2[i].CategoryTopicID.ToString();
                            row["topics"] = CUTopicsLevel2[i].Topic;
                            row["languageid"] = r["_CUB_LANGUAGES_ID"].ToString();
                            row["languagename"] = r["fullname"].ToString();
                            row["checked"] = r["checked"].ToString();
                            row["individuallanguage"] = CUTopicsLevel2[i].IndividualLanguage.ToString();
                            CurrentVisibleCatTopic.Rows.Add(row);
                        }
                    }
                }
                else
                {
                    DataRow row = CurrentVisibleCatTopic.NewRow();
                    row["categories"] = CUTopicsLevel2[i].Category;
                    row["categories_topics_id"] = CUTopicsLevel2[i].CategoryTopicID.ToString();
                    row["topics"] = CUTopicsLevel2[i].Topic;
                    row["languageid"] = "-1";
                    row["languagename"] = "";
                    row["checked"] = CUTopicsLevel2[i].TopicChecked.ToString();
                    row["individuallanguage"] = CUTopicsLevel2[i].IndividualLanguage.ToString();
                    CurrentVisibleCatTopic.Rows.Add(row);
                }

                if (CUTopicsLevel2[i].TopicTitle != string.Empty) TopicTitle2.Text = "<h4>" + CUTopicsLevel2[i].TopicTitle + "</h4>";
                string params_ = Request.Url.AbsoluteUri.ToString();
                if (IsPostBack && 0 < params_.IndexOf("nlreg.aspx")) // 新注册页面的绅士宣言在Session中没有清除。
                {
                    CUTopicsLevel2[i].TopicChecked = false;
                }
                // Unlike level one, an id that was not posted clears the tick even on
                // parent-dependent forms, unless a disabled mode is on.
                if (this.Page.IsPostBack)
                {
                    // 当页面是回传的情况,如果选中则勾选,否则取消勾选
                    if (Array.IndexOf(CatTopics, CUTopicsLevel2[i].CategoryTopicID.ToString()) >= 0)
                        CUTopicsLevel2[i].TopicChecked = true;
                    else
                        if (!DisabledChecked && !DisabledUnChecked)
                            CUTopicsLevel2[i].TopicChecked = false;
                }

                // Each session id ticks the topic once and is then removed from listCat.
                if (bUseSession)
                {
                    // 对Session中包含的项目，如果的CheckBox-Items存在的话，就进行选中。
                    if (listCat.IndexOf(CUTopicsLevel2[i].CategoryTopicID.ToString()) >= 0)
                    {
                        CUTopicsLevel2[i].TopicChecked = true;
                        listCat.Remove(CUTopicsLevel2[i].CategoryTopicID.ToString());
                    }
                }

                string Checked = "";
                if (CUTopicsLevel2[i].TopicChecked)
                {
                    Checked = "checked=\"checked\" ";
                    if (DisabledChecked)
                    {
                        Checked += "disabled=\"disabled\"";
                        TopicHiddenLevel2.Text = "<input type=\"hidden\" value=\"" + CUTopicsLevel2[i].CategoryTopicID.ToString() + "\" name=\"CatTopicID\" />";
                    }
                }
                else
                {
                    if (DisabledUnChecked) Checked = "disabled=\"disabled\"";
                }

                // A present key with an empty value forces the tick and drops any disabled
                // attribute, as at level one.
                if (CategoryColection != null && CategoryColection.Count > 0 && CategoryColection[CUTopicsLevel2[i].CategoryTopicID.ToString()] != null)
                {
                    if (CategoryColection[CUTopicsLevel2[i].CategoryTopicID.ToString()] == string.Empty && !CUTopicsLevel2[i].IndividualLanguage)
                    {
                        Checked = "checked=\"checked\" ";
                    }
                }

                string labelItemsString = string.Empty;
                if (CUTopicsLevel2.IsMandatoryCategoryTopic(CUTopicsLevel2[i].CategoryTopicID))
                {
                    labelItemsString = "<span class=\"category-validation\">*</span>";
                }

                // For example, unticked topic 12 gives <input type="checkbox" id="cat12"
                // value="12" name="CatTopicID"  /><label for="cat12">name</label>.
                Topic2.Text = "<input type=\"checkbox\" id=\"cat" + CUTopicsLevel2[i].CategoryTopicID.ToString()
                              + "\" value=\"" + CUTopicsLevel2[i].CategoryTopicID.ToString() + "\" name=\"CatTopicID\" "
                              + Checked + sLanguageVisibleStyle + " " + sIndividualLanguageClass + " /><label for=\"cat"
                              + CUTopicsLevel2[i].CategoryTopicID.ToString() + "\">" + labelItemsString + CUTopicsLevel2[i].Topic + "</label>";

                // As at level one, text made only of spaces or &nbsp; is skipped.
                if (UtilCommon.IsSettingTrue("CategoryTextEditable") && CUTopicsLevel2[i].CategoryEditText && CUTopicsLevel2[i].ShowText && CUTopicsLevel2[i].TopicText.Replace("&nbsp;", "").Trim() != string.Empty)
                {
                    Topic2Text.Text = string.Format("<div class=\"TopicText\">{0}</div>", CUTopicsLevel2[i].TopicText);
                }
            }
        }

        /// <summary>
        /// Renders one language checkbox for the topic whose id is in CurrentCatTopicID. The
        /// checked state comes from form data, then session, then the stored row, and
        /// CategoryColection can override it.
        /// </summary>
        protected void RepeaterListLanguages_ItemDataBound(Object sender, RepeaterItemEventArgs e)
        {
            int i = e.Item.ItemIndex;

            Literal Topic2 = (Literal)e.Item.FindControl("Topic2");

            if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
            {
                // Item index i matches the row index because dtLanguages is the DataSource that
                // was just bound.
                DataRow row = dtLanguages.Rows[i];

                //Category_Topic-checkbox表示
                string checkBoxName = CurrentCatTopicID + "_" + e.Item.Parent.Parent.UniqueID;
                string languageID = row["_CUB_LANGUAGES_ID"].ToString();
                string languageName = row["fullname"].ToString();
                string Checked = string.Empty;

                string[] LangSet = new string[0];
                // A posted group wins and is saved in session. Otherwise the session copy supplies
                // LangSet, and this language is removed from it, so "3,5" becomes "5" for language
                // 3 and then null after language 5.
                if (Request.Form[checkBoxName] != null)
                {
                    LangSet = Request.Form[checkBoxName].Split(new char[] { ',' });
                    Session[checkBoxName] = Request.Form[checkBoxName];
                }
                else
                {
                    if (Session[checkBoxName] != null)
                    {
                        LangSet = Session[checkBoxName].ToString().Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                        string SessionValue = "," + Session[checkBoxName].ToString() + ",";
                        SessionValue = SessionValue.Replace("," + languageID + ",", ",");
                        if (SessionValue.StartsWith(",")) SessionValue = SessionValue.Remove(0, 1);
                        if (SessionValue.EndsWith(",")) SessionValue = SessionValue.Remove(SessionValue.LastIndexOf(","), 1);
                        if (SessionValue == string.Empty)
                            Session[checkBoxName] = null;
                        else
                            Session[checkBoxName] = SessionValue;
                    }
                }

                // For a new contact, only membership in LangSet ticks a language, with no disabled
                // state or onclick.
                if (string.IsNullOrEmpty(ContactID))
                {
                    if (LangSet.Length != 0)
                    {
                        if (Array.IndexOf(LangSet, languageID) >= 0) Checked = "checked=\"checked\" ";
                    }
                }
                else
                {
                    bool bChecked = false;

                    // On postback, posted or session languages decide the tick. When LangSet is
                    // empty or lacks this language, the row's stored checked value is used only in
                    // a disabled mode.
                    if (this.Page.IsPostBack)
                    {
                        if (LangSet.Length != 0)
                        {
                            if (Array.IndexOf(LangSet, languageID) >= 0)
                                //表示此Category-Topic被勾选子分类,此时的语言分类选择Form数据要优先
                                bChecked = true;
                            else
                            {
                                //Disable模式存在Form数据丢失的情况下以默认的checked属性显示
                                if (DisabledChecked || DisabledUnChecked)
                                    Boolean.TryParse(row["checked"].ToString(), out bChecked);
                            }
                        }
                        else
                        {
                            //Form完全缺失的情况下以默认的checked属性显示
                            if (DisabledChecked || DisabledUnChecked)
                                Boolean.TryParse(row["checked"].ToString(), out bChecked);
                        }
                    }
                    else
                    {
                        // On first load, a non-empty LangSet decides alone. An empty LangSet falls
                        // back to the row's checked column, parsed with TryParse, so "0" from SQL
                        // stays false.
                        if (LangSet.Length != 0)
                        {
                            //表示此Category-Topic被勾选子分类,此时的语言分类选择Form数据要优先
                            if (Array.IndexOf(LangSet, languageID) >= 0)
                                bChecked = true;
                        }
                        else
                            Boolean.TryParse(row["checked"].ToString(), out bChecked);
                    }

                    if (bChecked)
                    {
                        Checked = "checked=\"checked\" ";
                        if (DisabledChecked) Checked += " disabled=\"disabled\" ";
                    }
                    else
                    {
                        if (DisabledUnChecked) Checked += " disabled=\"disabled\" ";
                    }

                    // Every existing-contact language box gets class cat_<topic id> and an onclick
                    // that calls checkParentCat with the matching class.
                    Checked += string.Format(" class=\"cat_{0}\" onclick=\"checkParentCat(this, 'cat_{0}')\"", CurrentCatTopicID);
                }

                if (CategoryColection != null && CategoryColection.Count > 0 && CategoryColection[CurrentCatTopicID] != null)
                {
                    // For example, the value "2,4" and language 4 give ",2,4," containing ",4,",
                    // so the box is ticked. This replaces any disabled attribute, class or onclick
                    // set above.
                    if (CategoryColection[CurrentCatTopicID] != string.Empty && ("," + CategoryColection[CurrentCatTopicID] + ",").IndexOf("," + languageID + ",") >= 0)
                        Checked = "checked=\"checked\" ";
                }

                // The id replaces "$" in UniqueID with "_" and appends the language id, so each
                // label's for attribute matches its own checkbox.
                Topic2.Text = "<input type=\"checkbox\" id=\"lang_" + e.Item.Parent.Parent.UniqueID.Replace("$", "_") + languageID
                              + "\" value=\"" + languageID
                              + "\" name=\"" + checkBoxName + "\" "
                              + Checked + " /><label for=\"lang_" + e.Item.Parent.Parent.UniqueID.Replace("$", "_") + languageID
                              + "\">" + languageName + "</label>";

                if (LangFormName.IndexOf(checkBoxName) < 0) LangFormName += string.Format("[{0}]", checkBoxName);
            }
        }

        /// <summary>
        /// Hidden topics render as hidden CatTopicID inputs, so they post together with the visible
        /// checkboxes.
        /// </summary>
        protected void HiddenTopicRepeater_ItemDataBound(Object sender, RepeaterItemEventArgs e)
        {
            i = e.Item.ItemIndex;

            if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
            {
                Literal HiddenTopic = (Literal)e.Item.FindControl("HiddenTopic");
                HiddenTopic.Text = "<input type=\"hidden\" value=\"" + CUHiddenTopics[i].CategoryTopicID.ToString() + "\" name=\"CatTopicID\" />";
            }
        }
        #endregion

        /// <summary>
        /// Get Languages
        /// </summary>
        /// <param name="topicId"></param>
        /// <returns></returns>
        private DataTable GetLanguages(int topicId)
        {
            // Languages are returned only when the individualTopicLanguage setting is "1".
            // Otherwise an empty table is returned and no language boxes render.
            if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
            {
                string language = string.Empty;
                // The language comes from the ln query value first, then from the contact named by
                // ci, then from the defaultLanguage setting.
                if (Request.QueryString["ln"] != null) language = Request.QueryString["ln"];

                if (string.IsNullOrEmpty(language) && Request.QueryString["ci"] != null)
                {
                    string contactid = Request.QueryString["ci"];
                    string getLanguageSql = "SELECT fk_language_id FROM NL_CONTACT WHERE contact_id = @contact_id";
                    SqlParameter[] parasLanguage = new SqlParameter[]
                    {
                        new SqlParameter("@contact_id",contactid)
                    };
                    // ExecuteScalar gives null when the contact row is missing, so the default
                    // language is used.
                    Object objLanguage = SqlHelper.ExecuteScalar(DB.Connection, CommandType.Text, getLanguageSql, parasLanguage);
                    if (objLanguage != null)
                        language = objLanguage.ToString();
                    else
                        language = string.Empty;
                }

                if (string.IsNullOrEmpty(language))
                    language = Renmenex.ContentUpdate.Utility.GetSettingValue("defaultLanguage");

                SqlParameter[] paras;
                StringBuilder sb = new StringBuilder();

                //新规邮件订阅时
                if (string.IsNullOrEmpty(ContactID))
                {
                    // For a new contact, every language row has checked 0. The registered-contact
                    // query below LEFT JOINs the contact's stored language choices and maps
                    // missing rows to 0.
                    paras = new SqlParameter[]
                    {
                        new SqlParameter("@language_id", language),
                        new SqlParameter("@nl_topics_id", topicId)
                    };

                    sb.AppendLine("SELECT [_CUB_LANGUAGES_ID]");
                    sb.AppendLine("      , name AS fullname, 0 as checked");
                    sb.AppendLine(" FROM ([dbo].[_CUB_TOPICS_LANGUAGES] t");
                    sb.AppendLine("    INNER JOIN dbo.udvw_CategoryLanguages v ON t.fk_CUB_LANGUAGES_ID = v._CUB_LANGUAGES_ID)");
                    sb.AppendLine(" WHERE fk_language_id = @language_id AND fk_NL_topics_id = @nl_topics_id AND t.status=1");
                }
                //注册邮件订阅时
                else
                {
                    paras = new SqlParameter[]
                    {
                        new SqlParameter("@language_id", language),
                        new SqlParameter("@nl_topics_id", topicId),
                        new SqlParameter("@contact_id", ContactID)
                    };

                    sb.AppendLine("SELECT [_CUB_LANGUAGES_ID]");
                    sb.AppendLine("      , name AS fullname, isnull(l.checked,0) as checked");
                    sb.AppendLine(" FROM ([dbo].[_CUB_TOPICS_LANGUAGES] t");
                    sb.AppendLine("    INNER JOIN dbo.udvw_CategoryLanguages v ON t.fk_CUB_LANGUAGES_ID = v._CUB_LANGUAGES_ID) ");
                    sb.AppendLine("    LEFT JOIN NL_CATEGORIES_TOPICS ct ON ct.fk_topics_id = t.fk_NL_topics_id");
                    sb.AppendLine("    LEFT JOIN [dbo].[NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES] l ON t.fk_CUB_LANGUAGES_ID = l.fk_CUB_Languages_Id");
                    sb.AppendLine("      AND ct.categories_topics_id = l.fk_categories_topics_id");
                    sb.AppendLine("      AND l.fk_contact_id = @contact_id");
                    sb.AppendLine(" WHERE fk_language_id = @language_id AND fk_NL_topics_id = @nl_topics_id AND t.status=1");
                }

                // The query runs on DBTools.DSN, while the contact lookup above uses
                // DB.Connection.
                DataSet ds = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, sb.ToString(), paras);

                // Stored in dtLanguages as well as returned, because the language item handler
                // reads it.
                if (ds.Tables.Count > 0) dtLanguages = ds.Tables[0];
                else dtLanguages = new DataTable();
            }
            else
                dtLanguages = new DataTable();

            return dtLanguages;
        }

        /// <summary>
        /// 获得当前Category-Topic ID列表
        /// </summary>
        /// <returns></returns>
        public string CurrentCatTopicIdList()
        {
            // Sorts on a string column, so ids order as text. For example, rows 9, 10 and 9 give
            // ",10,9," and return "10,9". With no rows, the result is an empty string.
            string catTopicIdList = ",";
            DataRow[] rows = CurrentVisibleCatTopic.Select("", "categories_topics_id");
            foreach (DataRow row in rows)
            {
                // Wrapping in commas makes the check match whole ids only, so 1 is not taken as
                // present because of 12.
                if (catTopicIdList.IndexOf("," + row["categories_topics_id"].ToString() + ",") < 0)
                    catTopicIdList = catTopicIdList + row["categories_topics_id"].ToString() + ",";
            }

            if (catTopicIdList.StartsWith(",")) catTopicIdList = catTopicIdList.Remove(0, 1);
            if (catTopicIdList.EndsWith(",")) catTopicIdList = catTopicIdList.Remove(catTopicIdList.LastIndexOf(","), 1);

            return catTopicIdList;
        }

        /// <summary>
        /// 是否是子节点自动赋值父节点的情况
        /// </summary>
        /// <returns></returns>
        public bool IsParentDependence()
        {
            // Depends on ParentCategoryId, so it returns false until InitCategories has read a
            // positive parent id.
            return ParentCategoryId > 0 && IsInternalRegistration();
        }

        public bool IsInternalRegistration()
        {
            // The test is case-insensitive and needs the name to appear after position 0, which
            // any absolute URL satisfies.
            return Request.Url.AbsoluteUri.IndexOf("nlreginternal.aspx", StringComparison.CurrentCultureIgnoreCase) > 0;
        }

        public bool IsNLReg()
        {
            // "nlreginternal.aspx" does not contain "nlreg.aspx", so internal registration URLs
            // return false here.
            return Request.Url.AbsoluteUri.IndexOf("nlreg.aspx", StringComparison.CurrentCultureIgnoreCase) > 0;
        }

        #endregion Methods
    }
}
