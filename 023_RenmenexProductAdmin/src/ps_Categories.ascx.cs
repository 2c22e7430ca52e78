/*
 * Runs the admin form for one category, shown beside two category trees: product categories and
 * accessories categories. On the first request Page_Load builds the labels and the status list,
 * then the dropdown and both trees, then fills the form from the "detaid" query value. Every save,
 * cancel, delete or tree click ends in Utility.Redirect with an entry id and a message code, and
 * the next first load turns that code into a message. Between postbacks the state lives in
 * ViewState-backed properties and hidden fields: the current and parent category ids, and whether
 * each type switch may be checked.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.IO;

using Renmenex.Product;
using Utility = Renmenex.Product.Utility;
using Renmenex.MultiText;
using Renmenex.Labelling;
using Renmenex.ContentUpdate;


namespace Renmenex.ProductAdmin
{
    /// <summary>
    /// The code-behind page is cast to ProductSettings wherever the language id is needed, so the
    /// control only works on such a page.
    /// </summary>
    public class ps_Categories : System.Web.UI.UserControl
    {
        protected Label lblMessage;
        protected HtmlGenericControl lbParentCategory;
        protected TextBox txtParentCategory;
        protected HiddenField hfParentCatID;
        protected HiddenField hfCurrentCatID;
        protected HiddenField hfCanCheckProduct;
        protected HiddenField hfCanCheckAccessories;
        protected HtmlGenericControl lbCategoryName;
        protected TextBox txtName;
        protected RequiredFieldValidator reqName;
        protected HtmlGenericControl lbCategoryNr;
        protected TextBox txtCategoryNr;
        protected RangeValidator ranCategoryNr;
        protected HtmlGenericControl lbDesc;
        protected TextBox txtDesc;
        protected HtmlGenericControl lbProductSwitch;
        protected CheckBox cbProductSwitch;
        protected HtmlGenericControl lbAccessoriesSwitch;
        protected CheckBox cbAccessoriesSwitch;
        protected CustomValidator cvSwitch;
        protected Literal ltImage;
        protected System.Web.UI.WebControls.Image imgImage;
        protected TextBox txtImageName;
        protected HtmlGenericControl lbStatus;
        protected DropDownList ddlStatus;
        protected RequiredFieldValidator reqStatus;
        protected HtmlGenericControl liaaa;
        protected HtmlGenericControl lbPosition;
        protected TextBox txtPosition;
        protected RangeValidator ranPosition;
        protected Button btnAddChild;
        protected Button btnSave;
        protected Button btnNewEntry;
        protected Button btnReset;
        protected Button btnDelete;
        protected Literal ltCategoryProduct;
        protected TreeView trvCategories;
        protected Literal ltCategoryAccessories;
        protected TreeView trvCategoriesAccesories;
        protected Panel pnlComfirmDelete;
        protected Label lblConfirmDelete;
        protected ImageButton ImageButton4;
        protected Literal lblConfirmDeleteEntry;
        protected Button btnComfirmDelete_Delete;
        protected Button btnComfirmDelete_Cancel;

        /// <summary>
        /// Recreated by each handler that shows text, because it is a plain field and is not kept
        /// across postbacks.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// Set only in initLabelling, which runs on the first load; it is a plain field, so on a
        /// postback it keeps its default unless something assigns it again.
        /// </summary>
        protected int currentLanguage;

        #region Properties of init values

        /// <summary>
        /// Maps the stored status values "True"/"False" to localized display text; it is kept in
        /// ViewState so it survives postbacks, and it is null until initLabelling fills it.
        /// </summary>
        public Dictionary<string, string> StatusList
        {
            get
            {
                if (ViewState["_StatusList"] != null)
                {
                    return (Dictionary<string, string>)ViewState["_StatusList"];
                }
                else
                {
                    return null;
                }
            }
            set
            {
                ViewState["_StatusList"] = value;
            }
        }

        /// <summary>
        /// Image width read from the "PROD_Image_Size_ProductMnt" setting in initDropDown; 0 until
        /// then.
        /// </summary>
        public int _DefaultWidth
        {
            get
            {
                if (ViewState["_DefaultWidth"] != null)
                {
                    return Convert.ToInt32(ViewState["_DefaultWidth"]);
                }
                else
                {
                    return 0;
                }
            }
            set
            {
                ViewState["_DefaultWidth"] = value;
            }
        }

        public int _DefaultHeight
        {
            get
            {
                if (ViewState["_DefaultHeight"] != null)
                {
                    return Convert.ToInt32(ViewState["_DefaultHeight"]);
                }
                else
                {
                    return 0;
                }
            }
            set
            {
                ViewState["_DefaultHeight"] = value;
            }
        }

        /// <summary>
        /// Upload folder from the "PROD_Image_Path_ProductMnt" setting, prefixed with "../../../"
        /// in initDropDown.
        /// </summary>
        public string _DefaultImagePath
        {
            get
            {
                if (ViewState["_DefaultImagePath"] != null)
                {
                    return ViewState["_DefaultImagePath"].ToString();
                }
                else
                {
                    return "";
                }
            }
            set
            {
                ViewState["_DefaultImagePath"] = value.ToString();
            }
        }

        /// <summary>
        /// Placeholder image shown when a category has no image or its file is missing, built in
        /// initLabelling.
        /// </summary>
        public string _DefaultImageURL
        {
            get
            {
                if (ViewState["_DefaultImageURL"] != null)
                {
                    return ViewState["_DefaultImageURL"].ToString();
                }
                else
                {
                    return "";
                }
            }
            set
            {
                ViewState["_DefaultImageURL"] = value.ToString();
            }
        }

        #endregion

        protected void Page_Load(object sender, EventArgs e)
        {
            // All setup runs only on the first request, because every action here redirects and so
            // the setup runs again with fresh query values.
            if (!IsPostBack)
            {
                // Order matters: initLabelling sets currentLanguage and StatusList, initDropDown
                // binds StatusList, and LoadFullTree queries with currentLanguage.
                initLabelling();
                initDropDown();
                LoadFullTree();

                Model_PROD_base_Category model = new Model_PROD_base_Category();
                model.__fk_language_id = ((ProductSettings)this.Page)._LanguageID;

                int _property_id = 0;
                // A missing or non-numeric "detaid" parses to 0, which is treated as a new entry.
                int.TryParse(Request.QueryString["detaid"], out _property_id);

                if (_property_id > 0)
                {
                    // If the id no longer exists, the form is left as the first load built it,
                    // with no entry loaded.
                    if (model._Read(_property_id))
                    {
                        LoadDataToInputFields(model);
                    }
                }
                else if (_property_id <= 0)
                {
                    btnDelete.Enabled = false;
                    ClearInputFields();
                }


                string msg = "";
                if (!string.IsNullOrEmpty(Request.QueryString["msg"]))
                {
                    // Lowercased, so "OK" and "ok" choose the same message.
                    msg = Request.QueryString["msg"].ToLower();
                }
                switch (msg)
                {
                    case "ok":
                        // A save confirmation is shown only when the redirect carried a real id;
                        // for example "detaid=12&msg=ok" shows the entry label, then 12, then the
                        // saved label.
                        if (_property_id > 0)
                        {
                            lblMessage.Text = CULabelling.getString("PROD_Entry") + " " + _property_id + " " + CULabelling.getString("PROD_SavedSuccessfully");
                        }
                        break;
                    case "exist":
                        lblMessage.Text = CULabelling.getString("PROD_EntryExist");
                        break;
                    case "delete":
                        lblMessage.Text = CULabelling.getString("PROD_EntryWasDeleted");
                        lblMessage.Attributes.Add("style", "color:red;");
                        break;
                    case "error":
                        lblMessage.Text = CULabelling.getString("PROD_SaveDataError");
                        break;
                }
            }
        }

        protected void btnAddChild_Click(object sender, EventArgs e)
        {
            string parent_name = "";
            // A selection in the product tree wins over one in the accessories tree.
            if (trvCategories.SelectedNode != null)
            {
                parent_name = trvCategories.SelectedNode.Text;
            }
            else if (trvCategoriesAccesories.SelectedNode != null)
            {
                parent_name = trvCategoriesAccesories.SelectedNode.Text;
            }

            if (!string.IsNullOrEmpty(parent_name))
            {
                // The loaded category becomes the parent. It must be read before ClearInputFields
                // empties hfCurrentCatID.
                string parent_id = hfCurrentCatID.Value;

                ClearInputFields();

                txtParentCategory.Text = parent_name;
                hfParentCatID.Value = parent_id;
                // Limits the type switches to the trees the new parent belongs to.
                EnableCheckbox(parent_id);
                txtName.Focus();
            }
        }

        protected void btnSave_Click(object sender, EventArgs e)
        {
            this.CULabelling = new Renmenex.Labelling.Labelling(this.currentLanguage);
            this.lblMessage.Attributes.Clear();
            this.lblMessage.Text = "";

            bool saved = false;
            bool isExist = false;
            bool _isDelete = false;

            Model_PROD_base_Category model = LoadInputFieldsToData();
            // The duplicate check gets the entry's own id, parent, language and trimmed name, so
            // renaming an entry to a name already taken under the same parent and language is
            // refused.
            isExist = model._IsExist(model.__PROD_base_Category_id, model.__fk_PROD_base_Category_id_parent, model.__fk_language_id, model.__categoryName);

            if (!isExist)
            {
                // An empty current id means a new entry, so the model is created rather than
                // updated.
                if (string.IsNullOrEmpty(hfCurrentCatID.Value))
                {
                    saved = model._Create();
                }
                else
                {
                    Model_PROD_base_Category model1 = new Model_PROD_base_Category();
                    // The entry is read again before the update; if it is gone, for example
                    // deleted in another session, the result is reported as "delete" instead of
                    // saving.
                    if (!model1._Read(model.__PROD_base_Category_id))
                    {
                        _isDelete = true;
                    }
                    else
                    {
                        saved = model._Update();
                    }
                }
            }

            // Results are checked in order saved, exist, deleted, then error. The redirect carries
            // whatever id the model holds after the call.
            if (saved)
            {
                Utility.Redirect(this.Page, model.__PROD_base_Category_id.ToString(), "ok");
            }
            else if (isExist)
            {
                Utility.Redirect(this.Page, model.__PROD_base_Category_id.ToString(), "exist");
            }
            else if (_isDelete)
            {
                Utility.Redirect(this.Page, model.__PROD_base_Category_id.ToString(), "delete");
            }
            else
            {
                Utility.Redirect(this.Page, model.__PROD_base_Category_id.ToString(), "error");
            }
        }

        protected void btnDelete_Click(object sender, EventArgs e)
        {
            // Each flag is true when its tree has no selection or its selected node has no
            // children.
            bool checkChildP = false;
            bool checkChildD = false;
            if (trvCategories.SelectedNode != null)
            {
                if (trvCategories.SelectedNode.ChildNodes.Count == 0)
                {
                    checkChildP = true;
                }
            }
            else
            {
                checkChildP = true;
            }

            if (trvCategoriesAccesories.SelectedNode != null)
            {
                if (trvCategoriesAccesories.SelectedNode.ChildNodes.Count == 0)
                {
                    checkChildD = true;
                }
            }
            else
            {
                checkChildD = true;
            }

            // Only a leaf, or no selection, in both trees opens the confirmation. For example, a
            // selected product node with 2 children leaves checkChildP false and shows the refusal
            // message.
            if (checkChildP && checkChildD)
            {
                ShowConfirmDeletePanel(true);
            }
            else
            {
                CULabelling = new Renmenex.Labelling.Labelling(this.currentLanguage);
                lblMessage.Text = CULabelling.getString("PROD_CannotDeleteThisEntry");
            }
        }

        protected void btnReset_Click(object sender, EventArgs e)
        {
            // Redirects with an empty id and message, which reloads the form as a blank new entry.
            Utility.Redirect(this.Page, "", "");
        }

        private void LoadFullTree()
        {
            // Both trees start from parent id 0, the root level.
            loadProductCategoryTree(null);
            loadAccessoriesCategoryTree(null);
        }

        private void loadProductCategoryTree(TreeNode parent_node)
        {
            Model_PROD_base_Category model = new Model_PROD_base_Category();
            model.__fk_language_id = this.currentLanguage;

            // For a child node, the node's Value holds the category id; if it does not parse,
            // TryParse yields 0 and the root level is queried.
            int parent_id = -1;
            if (parent_node == null)
            {
                parent_id = 0;
            }
            else
            {
                int.TryParse(parent_node.Value, out parent_id);
            }

            // One query runs per level. Rows give the name as the node text, the id as the node
            // value, and a "childs" count.
            DataTable dt = model._GetProductCategories(parent_id);

            TreeNode node;
            foreach (DataRow dr in dt.Rows)
            {
                node = new TreeNode(Utility.ToString(dr["categoryname"]), Utility.ToString(dr["PROD_base_Category_id"]));

                if (parent_node == null)
                {
                    this.trvCategories.Nodes.Add(node);
                }
                else
                {
                    parent_node.ChildNodes.Add(node);
                }

                int childs = Utility.ToInt32(dr["childs"]);
                // Recursion goes down only when the row reports children, so a leaf costs no extra
                // query.
                if (childs > 0)
                {
                    loadProductCategoryTree(node);
                }
            }
        }

        private void loadAccessoriesCategoryTree(TreeNode parent_node)
        {
            Model_PROD_base_Category model = new Model_PROD_base_Category();
            model.__fk_language_id = this.currentLanguage;

            int parent_id = -1;
            if (parent_node == null)
            {
                parent_id = 0;
            }
            else
            {
                int.TryParse(parent_node.Value, out parent_id);
            }

            // Same walk as loadProductCategoryTree, but over the accessories query, filling the
            // second tree.
            DataTable dt = model._GetAccessoriesCategories(parent_id);

            TreeNode node;
            foreach (DataRow dr in dt.Rows)
            {
                node = new TreeNode(Utility.ToString(dr["categoryname"]), Utility.ToString(dr["PROD_base_Category_id"]));

                if (parent_node == null)
                {
                    this.trvCategoriesAccesories.Nodes.Add(node);
                }
                else
                {
                    parent_node.ChildNodes.Add(node);
                }

                int childs = Utility.ToInt32(dr["childs"]);
                if (childs > 0)
                {
                    loadAccessoriesCategoryTree(node);
                }
            }
        }

        #region Init forms


        private void initLabelling()
        {
            this.currentLanguage = ((ProductSettings)this.Page)._LanguageID;
            CULabelling = new Renmenex.Labelling.Labelling(this.currentLanguage);

            lbCategoryNr.InnerText = CULabelling.getString("PROD_CategoryNr");
            lbCategoryName.InnerText = CULabelling.getString("PROD_CategoryName");
            lbDesc.InnerText = CULabelling.getString("PROD_Description");
            lbParentCategory.InnerText = CULabelling.getString("PROD_ParentCategory");
            lbProductSwitch.InnerText = CULabelling.getString("PROD_ProductSwitch");
            lbAccessoriesSwitch.InnerText = CULabelling.getString("PROD_AccessoriesSwitch");
            lbStatus.InnerText = CULabelling.getString("PROD_Status");
            lbPosition.InnerText = CULabelling.getString("PROD_Position");
            ltImage.Text = CULabelling.getString("PROD_Image");
            ltCategoryProduct.Text = CULabelling.getString("PROD_CategoryProduct");
            ltCategoryAccessories.Text = CULabelling.getString("PROD_CategoryAccessories");
            btnAddChild.Text = CULabelling.getString("PROD_AddChild");
            btnSave.Text = CULabelling.getString("PROD_Save");
            btnNewEntry.Text = CULabelling.getString("PROD_NewEntry");
            btnReset.Text = CULabelling.getString("PROD_Cancel");
            btnDelete.Text = CULabelling.getString("PROD_Delete");

            this.reqName.ErrorMessage = CULabelling.getString("PROD_CorrectVal");
            this.reqStatus.ErrorMessage = CULabelling.getString("PROD_CorrectVal");
            this.ranPosition.ErrorMessage = CULabelling.getString("PROD_CorrectVal");
            this.ranCategoryNr.ErrorMessage = CULabelling.getString("PROD_CorrectVal");
            this.cvSwitch.ErrorMessage = CULabelling.getString("PROD_CorrectVal");

            this.lblConfirmDelete.Text = CULabelling.getString("PROD_Delete");
            this.lblConfirmDeleteEntry.Text = CULabelling.getString("PROD_ConfirmDeleteEntry");
            this.btnComfirmDelete_Delete.Text = CULabelling.getString("PROD_Delete");
            this.btnComfirmDelete_Cancel.Text = CULabelling.getString("PROD_Cancel");

            StatusList = new Dictionary<string, string>();
            StatusList.Add("True", CULabelling.getString("PROD_Active"));
            StatusList.Add("False", CULabelling.getString("PROD_Inactive"));

            // An empty language key falls back to "de". For key "en" the placeholder is
            // "../../img/uploadimage_en.gif".
            string languageKey = Utility.GetLanguageKey(this.currentLanguage).Trim();
            if (languageKey == "")
            {
                languageKey = "de";
            }
            _DefaultImageURL = "../../img/uploadimage_" + languageKey + ".gif";
            imgImage.ImageUrl = _DefaultImageURL;
        }

        private void initDropDown()
        {
            CULabelling = new Renmenex.Labelling.Labelling(((ProductSettings)this.Page)._LanguageID);

            // Keys ("True"/"False") become item values, so they match model.__active.ToString()
            // when an entry is loaded; the localized texts are shown.
            ddlStatus.DataSource = StatusList;
            ddlStatus.DataTextField = "Value";
            ddlStatus.DataValueField = "Key";
            ddlStatus.DataBind();

            int Width = 0;
            int Height = 0;
            // Width and height are passed by ref and stay 0 if the setting supplies nothing.
            Utility.GetHeightWidth("PROD_Image_Size_ProductMnt", ref Width, ref Height);
            _DefaultHeight = Height;
            _DefaultWidth = Width;

            _DefaultImagePath = Utility.GetSettingValue("PROD_Image_Path_ProductMnt");
            _DefaultImagePath = Utility.ConCatPath("../../../", _DefaultImagePath);
        }

        protected void trvCategories_SelectedNodeChanged(object sender, EventArgs e)
        {
            int _property_id = 0;

            // The tree is taken from sender rather than from a named field, so the same handler
            // can serve either tree.
            TreeView tv = (TreeView)sender;
            // Mono raises this event also when LoadDataToInputFields selects the node on a first
            // load; only a click (a postback) redirects.
            if (IsPostBack && int.TryParse(tv.SelectedValue, out _property_id))
            {
                // The selected id is put in the query, so the next first load reads that entry.
                Utility.Redirect(this.Page, tv.SelectedValue, "");
            }
        }

        private void LoadDataToInputFields(Model_PROD_base_Category model)
        {
            lblMessage.Text = "";

            txtDesc.Text = model.__description;
            txtName.Text = model.__categoryName;
            hfCurrentCatID.Value = model.__PROD_base_Category_id.ToString();

            txtParentCategory.Text = model.__parentCategoryName;
            hfParentCatID.Value = model.__fk_PROD_base_Category_id_parent.ToString();

            // A category number of 0 or Int32.MinValue is shown as an empty box instead of a
            // number.
            if (model.__category_nr != 0 && model.__category_nr != Int32.MinValue)
                txtCategoryNr.Text = model.__category_nr.ToString();

            txtPosition.Text = model.__position.ToString();

            cbProductSwitch.Checked = model.__category_product;
            cbAccessoriesSwitch.Checked = model.__category_accessories;

            Utility.SetValueToDropDown(this.ddlStatus, model.__active.ToString());

            // Runs before the trees are searched, so the checks below can still disable a switch
            // that EnableCheckbox enabled.
            EnableCheckbox(hfParentCatID.Value);
            
            // Finding the node also expands its ancestors, so the selection is visible in the
            // tree.
            TreeNode node = GetTheNodeByValue(this.trvCategories.Nodes, hfCurrentCatID.Value);
            if (node != null)
            {
                node.Select();
                if (node.ChildNodes.Count > 0)
                {
                    // A category with children in the product tree cannot have its product switch
                    // changed. The accessories tree gets the same rule below.
                    cbProductSwitch.Enabled = false;
                }
            }

            node = GetTheNodeByValue(this.trvCategoriesAccesories.Nodes, hfCurrentCatID.Value);
            if (node != null)
            {
                node.Select();
                if (node.ChildNodes.Count > 0)
                {
                    cbAccessoriesSwitch.Enabled = false;
                }
            }

            btnAddChild.Enabled = true;
            btnDelete.Enabled = true;

            if (string.IsNullOrEmpty(model.__image))
            {
                imgImage.ImageUrl = _DefaultImageURL;
            }
            else
            {
                string path = Utility.GetSettingValue("PROD_Image_Path_ProductMnt");

                // The web path is "~" plus the setting folder plus the stored file name with
                // height and width added; that is the resized variant of the image.
                path = Utility.ConCatPath("~", path);
                path = Utility.ConCatPath(path, Utility.AddHeightWidthToFileName(model.__image, _DefaultHeight, _DefaultWidth));

                string path_to_server = Server.MapPath(path);
                // The file is checked on disk through Server.MapPath; if it is missing, the
                // placeholder is shown, but txtImageName still keeps the stored name so a save
                // does not clear it.
                if (System.IO.File.Exists(path_to_server))
                {
                    this.imgImage.ImageUrl = path;
                }
                else
                {
                    this.imgImage.ImageUrl = _DefaultImageURL;
                }
                this.txtImageName.Text = model.__image;
            }

            // In languages other than the default, the category number is read-only, so it can
            // only be edited in the default language.
            if (((ProductSettings)this.Page)._LanguageID != UtilCommon.GetSettingDefaultLanguage())
            {
                txtCategoryNr.ReadOnly = true;
            }
        }

        private Model_PROD_base_Category LoadInputFieldsToData()
        {
            Model_PROD_base_Category model = new Model_PROD_base_Category();
            int number = Int32.MinValue;

            // Ids that do not parse, including the empty ones of a new entry, become
            // Int32.MinValue.
            if (int.TryParse(hfCurrentCatID.Value, out number))
            {
                model.__PROD_base_Category_id = number;
            }
            else
            {
                model.__PROD_base_Category_id = Int32.MinValue;
            }

            if (int.TryParse(hfParentCatID.Value, out number))
            {
                model.__fk_PROD_base_Category_id_parent = number;
            }
            else
            {
                model.__fk_PROD_base_Category_id_parent = Int32.MinValue;
            }

            model.__categoryName = txtName.Text.Trim();
            model.__description = txtDesc.Text.Trim();
            model.__image = "";

            model.__category_accessories = cbAccessoriesSwitch.Checked;
            model.__category_product = cbProductSwitch.Checked;
            // Without a selected status, __active stays at the model's default value.
            if (!string.IsNullOrEmpty(ddlStatus.SelectedValue))
            {
                model.__active = Utility.ConvertStringToBoolean(ddlStatus.SelectedValue);
            }

            int _nr = 0;
            // A blank or non-numeric category number or position becomes 0, because TryParse sets
            // 0 on failure.
            int.TryParse(txtCategoryNr.Text, out _nr);
            model.__category_nr = _nr;
            int _position = 0;
            int.TryParse(txtPosition.Text, out _position);
            model.__position = _position;

            // The logged-in user is set as both creator and modifier; the model chooses which to
            // use when creating or updating.
            int loginUser = Utility.GetLoginUserID(Request);
            model.__fk_Contact_Id_Created = loginUser;
            model.__fk_Contact_Id_Modified = loginUser;
            model.__fk_language_id = ((ProductSettings)this.Page)._LanguageID;
            model.__image = txtImageName.Text.Trim();

            return model;
        }

        private void ClearInputFields()
        {
            hfCurrentCatID.Value = "";
            hfParentCatID.Value = "";

            txtParentCategory.Text = "";
            txtCategoryNr.Text = "";
            txtName.Text = "";
            txtDesc.Text = "";
            txtCategoryNr.ReadOnly = false;
            txtPosition.Text = "";

            // Index -1 clears the status selection, so reqStatus needs a new choice.
            ddlStatus.SelectedIndex = -1;
            cbProductSwitch.Checked = false;
            cbAccessoriesSwitch.Checked = false;
            cbProductSwitch.Enabled = true;
            cbAccessoriesSwitch.Enabled = true;

            imgImage.ImageUrl = _DefaultImageURL;
            txtImageName.Text = "";

            lblMessage.Text = "";
            // With no entry loaded, delete and add-child have nothing to act on.
            btnDelete.Enabled = false;
            btnAddChild.Enabled = false;
            txtName.Focus();
        }

        /// <summary>
        /// Given a parent id, this enables each type switch only if the parent is a root or lies in
        /// that tree. It mirrors the result as "1" or "" in hidden fields that go to the page.
        /// </summary>
        private void EnableCheckbox(string parent_id)
        {
            hfCanCheckProduct.Value = "";
            hfCanCheckAccessories.Value = "";

            // Both switches start disabled and are enabled only by the checks below.
            cbProductSwitch.Enabled = false;
            cbAccessoriesSwitch.Enabled = false;

            // An empty or "0" parent means a root category, which may belong to either tree.
            if (string.IsNullOrEmpty(parent_id) || parent_id == "0")
            {
                //rootnode
                hfCanCheckProduct.Value = "1";
                hfCanCheckAccessories.Value = "1";

                cbProductSwitch.Enabled = true;
                cbAccessoriesSwitch.Enabled = true;
                return;
            }

            TreeNode node = GetTheNodeByValue(this.trvCategories.Nodes, parent_id);
            if (node != null)
            {
                hfCanCheckProduct.Value = "1";
                cbProductSwitch.Enabled = true;
            }
            else
            {
                // A parent outside the product tree forces the product switch off, so a child
                // cannot be a product category under a non-product parent.
                cbProductSwitch.Checked = false;
            }

            node = GetTheNodeByValue(this.trvCategoriesAccesories.Nodes, parent_id);
            if (node != null)
            {
                hfCanCheckAccessories.Value = "1";
                cbAccessoriesSwitch.Enabled = true;
            }
            else
            {
                cbAccessoriesSwitch.Checked = false;
            }
        }

        /// <summary>
        /// Does a depth-first search over the tree for a node whose Value matches. As a side effect
        /// it leaves the path to the match expanded and collapses subtrees searched without a
        /// match.
        /// </summary>
        private TreeNode GetTheNodeByValue(TreeNodeCollection nodes, string value)
        {
            TreeNode valTreeNode;

            foreach (TreeNode node in nodes)
            {
                // Expanded is a nullable bool, so both "not set" and false count as collapsed.
                if (!node.Expanded.HasValue || node.Expanded == false)
                {
                    node.Expand();
                }

                if (node.Value == value)
                {
                    return node;
                }

                // For a tree 1 > 2 > 3, searching "3" expands 1 and then 2, finds 3, and returns
                // before any collapse, so 1 and 2 stay open.
                valTreeNode = GetTheNodeByValue(node.ChildNodes, value);
                if (valTreeNode != null)
                {
                    return valTreeNode;
                }

                // Reached only when neither this node nor any node below it matched.
                node.Collapse();
            }

            return null;
        }

        protected void btnComfirmDelete_Delete_Click(object sender, EventArgs e)
        {
            // Acts only when an entry is loaded; the current user is recorded as modifier of the
            // delete.
            if (!string.IsNullOrEmpty(hfCurrentCatID.Value))
            {
                Model_PROD_base_Category model = new Model_PROD_base_Category();
                model.__fk_Contact_Id_Modified = Utility.GetLoginUserID(Request);

                int cat_id = 0;
                // A non-numeric id gives 0, which is passed to _Delete unchanged.
                int.TryParse(hfCurrentCatID.Value, out cat_id);
                model.__PROD_base_Category_id = cat_id;
                if (model._Delete())
                {
                    // On success the redirect clears the id, so the form reloads empty with the
                    // delete message.
                    Utility.Redirect(this.Page, "", "delete");
                }
            }

            // Reached when nothing was deleted; it closes the confirmation and keeps the entry on
            // screen.
            this.ShowConfirmDeletePanel(false);
        }

        protected void btnComfirmDelete_Cancel_Click(object sender, EventArgs e)
        {
            ShowConfirmDeletePanel(false);
        }

        /// <summary>
        /// While confirming, only the confirmation panel's buttons can be used; every action button
        /// is hidden, and all are shown again on close.
        /// </summary>
        private void ShowConfirmDeletePanel(bool isShow)
        {
            this.pnlComfirmDelete.Visible = isShow;
            btnSave.Visible = !isShow;
            btnReset.Visible = !isShow;
            btnDelete.Visible = !isShow;
            btnNewEntry.Visible = !isShow;
            btnAddChild.Visible = !isShow;
        }
        #endregion
    }
}
