/*
 * Runs an admin panel that links accessory products to the product being edited on a
 * ProductDetails host page. The host page supplies the product, detail and language IDs. On the
 * first request the labels are set, the top level of the category tree is loaded, the accessory
 * list is bound, and either one link is loaded for editing or a blank entry is prepared. Accessory
 * lookup is by number or name within the selected category and its subcategories. The search mode,
 * keyword and sort order live in ViewState, so paging and sorting postbacks rerun the same query.
 * The ICooperate members let the host page validate, save and reload the panel, and each save or
 * delete ends in a redirect that carries a message key back into initAll.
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
using System.Xml.Linq;
using Renmenex.Labelling;
using Renmenex.ContentUpdate;
using Renmenex.Product;
using Utility = Renmenex.Product.Utility;

namespace Renmenex.ProductAdmin
{
    public class pd_Accessories : System.Web.UI.UserControl, Renmenex.ProductAdmin.ICooperate
    {
        /// <summary>
        /// Not kept across postbacks, so handlers that run on a postback (search, header binding,
        /// Save) build a new instance before reading strings. initLabelling builds it from the UI
        /// language, while those handlers build it from the page's language ID.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        protected int currentLanguage;

        protected Label lblMessage;
        protected Button btnNewEntry;
        protected Panel pnFields;
        protected HiddenField hfProductAccessoriesID;
        protected HtmlGenericControl ulInput;
        protected Literal ltCategory;
        protected TreeView treeCategory;
        protected HiddenField hfCategoryID;
        protected Literal ltAccessoriesNr;
        protected TextBox txtAccessoriesNr;
        protected ImageButton btnSearchAccessoriesNr;
        protected RequiredFieldValidator rfvAccessoriesName;
        protected Literal ltAccessoriesName;
        protected TextBox txtAccessoriesName;
        protected ImageButton btnSearchAccessoriesName;
        protected TextBox hfAccessoriesID;
        protected Literal ltPosition;
        protected TextBox txtPosition;
        protected RangeValidator ranPosition;
        protected Button btnSave;
        protected Button btnCancel;
        protected Button btnDelete;
        protected GridView gvAccessories;
        protected Panel pnSearchResult;
        protected HtmlGenericControl ltSearchTitleLabel;
        protected HtmlGenericControl ltSearchResult;
        protected ImageButton imbSearchClose;
        protected GridView gvSearchAccessories;
        protected Button btnSearchCancel;
        protected Panel pnlComfirmDelete;
        protected Label lblConfirmDelete;
        protected ImageButton ImageButton4;
        protected Literal lblConfirmDeleteEntry;
        protected Button btnComfirmDelete_Delete;
        protected Button btnComfirmDelete_Cancel;

        /// <summary>
        /// Search mode kept in ViewState. It is "name" when nothing is stored or the stored value
        /// is empty, and searchAccessories only distinguishes "name" and "nr".
        /// </summary>
        protected string _searchBy
        {
            get
            {
                if (ViewState["searchBy"] == null || ViewState["searchBy"].ToString() == "")
                    return "name";
                else
                    return ViewState["searchBy"].ToString();
            }

            set
            {
                // An empty value is ignored, so the previously stored mode stays in effect.
                if (value != "")
                    ViewState["searchBy"] = value;
            }
        }

        /// <summary>
        /// Keyword of the last search, kept in ViewState so paging and sorting postbacks can repeat
        /// it. It returns "" when nothing is stored.
        /// </summary>
        protected string _keyword
        {
            get
            {
                if (ViewState["keyword"] == null || ViewState["keyword"].ToString() == "")
                    return "";
                else
                    return ViewState["keyword"].ToString();
            }

            set
            {
                // An empty text box does not overwrite the stored keyword, so a search with an
                // empty box reuses the previous keyword.
                if (value != "")
                    ViewState["keyword"] = value;
            }
        }

        protected void Page_Load(object sender, EventArgs e)
        {
            // Runs only on the first request. Postbacks rely on view state for the labels, the
            // tree and the grids.
            if (!Page.IsPostBack)
            {
                // Must precede initTree, which reads CULabelling for the text of the select-all
                // root node.
                initLabelling();
                initTree();
                initAll();
            }
        }

        /// <summary>
        /// Builds the panel's state from the host page: it binds the list, then picks a mode from
        /// the detail ID and shows the message named by the msg query value.
        /// </summary>
        private void initAll()
        {
            loadProductAccessoriesList();

            ulInput.Visible = false;

            // A positive ID loads that link for editing, and a negative ID (btnNewEntry redirects
            // with "-1") opens a blank form. Zero leaves the form hidden.
            int currentID = ((ProductDetails)this.Page)._DetailID;

            if (currentID > 0)
                LoadDetail(currentID);
            else if (currentID < 0)
            {
                //new entry
                txtPosition.Text = (gvAccessories.Rows.Count + 1).ToString();
                ulInput.Visible = true;
                btnSave.Enabled = true;
                btnCancel.Enabled = true;

            }

            //Save success
            string _temp = "";
            if (!string.IsNullOrEmpty(Request.QueryString["msg"]))
                _temp = Request.QueryString["msg"].ToLower();

            // The keys match the ones Save and the delete handler pass to Utility.Redirect: "ok",
            // "delete" and "error". Any other value shows no message.
            switch (_temp)
            {
                case "ok":
                    // The saved message names the entry ID, so it appears only when a positive
                    // detail ID was loaded.
                    if (currentID > 0)
                        lblMessage.Text = CULabelling.getString("PROD_Entry") + " " + currentID.ToString() + " " + CULabelling.getString("PROD_SavedSuccessfully");
                    break;
                case "delete":
                    lblMessage.Text = CULabelling.getString("PROD_EntryWasDeleted");
                    lblMessage.Attributes.Add("style", "color:red;");
                    break;
                case "error":
                    lblMessage.Text = CULabelling.getString("PROD_SaveDataError");
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Applies localized text to the labels, buttons, validators, list headers and the
        /// delete-confirmation panel.
        /// </summary>
        private void initLabelling()
        {
            currentLanguage = ((ProductDetails)this.Page)._LanguageID;
            CULabelling = new Renmenex.Labelling.Labelling(Renmenex.ContentUpdate.Identity.UILanguageId);
            ltCategory.Text = CULabelling.getString("PROD_Category");
            ltAccessoriesNr.Text = CULabelling.getString("PROD_AccessoriesProductNr");
            ltAccessoriesName.Text = CULabelling.getString("PROD_AccessoriesProduct");
            ltPosition.Text = CULabelling.getString("PROD_Position");

            btnNewEntry.Text = CULabelling.getString("PROD_NewEntry");
            btnCancel.Text = CULabelling.getString("PROD_Cancel");
            btnDelete.Text = CULabelling.getString("PROD_Delete");
            btnSave.Text = CULabelling.getString("PROD_Save");

            ranPosition.ErrorMessage = CULabelling.getString("PROD_CorrectVal");
            rfvAccessoriesName.ErrorMessage = CULabelling.getString("PROD_CorrectVal");

            // Header indexes follow the column order declared in the markup for gvAccessories.
            gvAccessories.Columns[0].HeaderText = CULabelling.getString("PROD_Pos");
            gvAccessories.Columns[1].HeaderText = CULabelling.getString("PROD_Category");
            gvAccessories.Columns[2].HeaderText = CULabelling.getString("PROD_Accessories");

            lblConfirmDelete.Text = CULabelling.getString("PROD_Delete");
            lblConfirmDeleteEntry.Text = CULabelling.getString("PROD_ConfirmDeleteEntry");
            btnComfirmDelete_Delete.Text = CULabelling.getString("PROD_Delete");
            btnComfirmDelete_Cancel.Text = CULabelling.getString("PROD_Cancel");

        }

        /// <summary>
        /// Loads only the top-level accessory categories (parent 0). Deeper levels arrive on demand
        /// through treeCategory_TreeNodePopulate.
        /// </summary>
        private void initTree()
        {
            Model_PROD_base_Category model = new Model_PROD_base_Category();
            model.__fk_language_id = ((ProductDetails)this.Page)._LanguageID;
            System.Data.DataTable dt = model._GetAccessoriesCategories(0);

            // The root node has an empty value, which GetSubNodeIDList adds to the category list
            // when the root is the selection.
            treeCategory.Nodes.Add(new TreeNode("[" + CULabelling.getString("PROD_SelectAll") + "]", ""));
            PopulateNodes(dt, treeCategory.Nodes);
        }

        /// <summary>
        /// Lists the accessories linked to the current product. With no positive product ID the
        /// grid stays unbound and the new-entry button keeps its markup state.
        /// </summary>
        private void loadProductAccessoriesList()
        {
            int currentProductID = ((ProductDetails)this.Page)._ProductId;

            if (currentProductID > 0)
            {
                btnNewEntry.Enabled = true;
                Model_PROD_base_Product_Accessories Accessories = new Model_PROD_base_Product_Accessories();
                Accessories.__fk_language_id = ((ProductDetails)this.Page)._LanguageID;
                gvAccessories.DataSource = Accessories._GetProductAccessoriesByProductID(currentProductID);
                gvAccessories.DataBind();
            }
        }

        /// <summary>
        /// Returns the form to its hidden state, with no record, no category selection and the
        /// position preset to the next free slot, and clears the message.
        /// </summary>
        private void ClearTextbox()
        {
            hfProductAccessoriesID.Value = "";
            hfCategoryID.Value = "";
            hfAccessoriesID.Text = "";
            txtAccessoriesName.Text = "";
            txtPosition.Text = (gvAccessories.Rows.Count + 1).ToString();

            if (treeCategory.SelectedNode != null)
                treeCategory.SelectedNode.Selected = false;

            ulInput.Visible = false;
            btnSave.Enabled = false;
            btnCancel.Enabled = false;
            btnDelete.Enabled = false;

            pnlComfirmDelete.Visible = false;

            lblMessage.Text = "";
            lblMessage.Attributes.Clear();
        }

        /// <summary>
        /// Fills the form from one stored link. If the read fails, nothing changes and the form
        /// stays as initAll left it.
        /// </summary>
        private void LoadDetail(int id)
        {
            Model_PROD_base_Product_Accessories Accessories = new Model_PROD_base_Product_Accessories();
            Accessories.__fk_language_id = ((ProductDetails)this.Page)._LanguageID;

            if (Accessories._Read(id))
            {
                hfProductAccessoriesID.Value = Accessories.__PROD_base_Product_Accessories_id.ToString();
                hfCategoryID.Value = Accessories.__fk_PROD_base_Category_id.ToString();

                //selected category
                TreeNode tn = GetTheNodeByValue(treeCategory.Nodes, hfCategoryID.Value);
                if (tn != null)
                    tn.Select();

                hfAccessoriesID.Text = Accessories.__fk_PROD_base_Product_id_Accessories.ToString();
                txtAccessoriesNr.Text = Accessories.__fk_PROD_base_Product_id_Accessories_Nr;
                txtAccessoriesName.Text = Accessories.__fk_PROD_base_Product_id_Accessories_Name;
                txtPosition.Text = Accessories.__position.ToString();

                ulInput.Visible = true;
                btnSave.Enabled = true;
                btnCancel.Enabled = true;
                btnDelete.Enabled = true;
                pnlComfirmDelete.Visible = false;
            }
        }

        protected void btnSave_Click(object sender, EventArgs e)
        {
            Save();
        }

        protected void btnNewEntry_Click(object sender, EventArgs e)
        {
            Utility.Redirect(this.Page, "-1", "");
        }

        protected void btnCancel_Click(object sender, EventArgs e)
        {
            Utility.Redirect(this.Page, "", "");
        }

        protected void btnDelete_Click(object sender, EventArgs e)
        {
            ShowConfirmDeletePanel(true);
        }

        /// <summary>
        /// DataItemIndex is -1 for header and footer rows, so only data rows become clickable. A
        /// click anywhere on a row posts back a Select command for that row.
        /// </summary>
        protected void gvAccessories_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.DataItemIndex > -1)
                e.Row.Attributes["onclick"] = Page.ClientScript.GetPostBackClientHyperlink(gvAccessories, "Select$" + e.Row.RowIndex.ToString());

        }

        /// <summary>
        /// Selection is not kept in the grid. The hidden hfID of the clicked row is sent to
        /// Utility.Redirect, and the next request loads that link through initAll.
        /// </summary>
        protected void gvAccessories_SelectedIndexChanging(object sender, GridViewSelectEventArgs e)
        {
            HiddenField hfDetailID = (HiddenField)gvAccessories.Rows[e.NewSelectedIndex].FindControl("hfID");
            Utility.Redirect(this.Page, hfDetailID.Value, "");
        }

        /// <summary>
        /// Runs the accessory query for the current keyword, search mode and category subtree. One
        /// hit fills the form directly, several hits open the sortable result panel, and no hit
        /// shows a not-found message.
        /// </summary>
        private void searchAccessories()
        {
            System.Data.DataTable dt = null;
            Model_PROD_base_Product_Accessories model = new Model_PROD_base_Product_Accessories();
            model.__fk_language_id = ((ProductDetails)this.Page)._LanguageID;
            lblMessage.Text = "";
            int _searchProductID = 0;
            bool _presentData = false;

            // The walk prefixes every ID with a comma, so the first character is removed. For
            // example, node 5 with children 7 and 9 yields ",5,7,9", which becomes "5,7,9". With
            // no selected node the list is "".
            string subCategoryList = GetSubNodeIDList(treeCategory.SelectedNode, "");
            if (subCategoryList.Length > 0)
                subCategoryList = subCategoryList.Substring(1);

            #region "search products by specified condition.
            //default search param
            string _searchName = "";
            string _searchNr = "";
            string _order = "";
            string _field = "";

            if (this.ViewState["accessories_orderfield"] != null)
                _field = this.ViewState["accessories_orderfield"].ToString();
            if (this.ViewState["accessories_order"] != null)
                _order = this.ViewState["accessories_order"].ToString();

            // Only one of the two filters is filled, depending on which search button set
            // _searchBy. The other is passed as "".
            if (_searchBy == "name")
                _searchName = _keyword;
            else if (_searchBy == "nr")
                _searchNr = _keyword;

            dt = model._GetAccessoriesByCategoryID(subCategoryList, _searchName, _searchNr);
            #endregion

            //search result
            if (dt != null && dt.Rows.Count > 0)
            {
                // A single match skips the list and copies that product's number, name and ID
                // straight into the form.
                if (dt.Rows.Count == 1)
                {
                    _searchProductID = Utility.ToInt32(dt.Rows[0]["PROD_base_product_id"]);

                    Model_PROD_base_Product _bSP = new Model_PROD_base_Product();

                    if (_bSP._Read(_searchProductID))
                    {
                        txtAccessoriesNr.Text = _bSP.__product_nr;
                        txtAccessoriesName.Text = _bSP.__product_name;
                        hfAccessoriesID.Text = _bSP.__PROD_base_Product_id.ToString();
                    }

                }
                else
                {
                    //present data
                    _presentData = true;

                    // With no stored sort, results default to product_name ascending. The default
                    // is written to ViewState before binding, because the header handler reads the
                    // order field and calls ToString on it.
                    if (String.IsNullOrEmpty(_field))
                    {
                        this.ViewState["accessories_order"] = _order = "asc";
                        this.ViewState["accessories_orderfield"] = _field = "product_name";
                    }

                    //row sorting
                    dt.DefaultView.Sort = _field + " " + _order;
                }
            }

            if (dt != null && _presentData == true)
            {
                gvSearchAccessories.DataSource = dt;
                gvSearchAccessories.DataBind();

                //multi language
                currentLanguage = ((ProductDetails)this.Page)._LanguageID;
                CULabelling = new Renmenex.Labelling.Labelling(currentLanguage);
                // The localized text carries a {0} placeholder that receives the number of
                // matching rows.
                string _str = CULabelling.getString("PROD_result{0}");
                ltSearchResult.InnerText = string.Format(_str, dt.Rows.Count);

                pnSearchResult.Visible = true;
            }
            else if (dt == null || dt.Rows.Count == 0)
            {
                hfAccessoriesID.Text = "";

                if (_searchBy == "name")
                    txtAccessoriesNr.Text = "";
                else
                    txtAccessoriesName.Text = "";

                //multi language
                currentLanguage = ((ProductDetails)this.Page)._LanguageID;
                CULabelling = new Renmenex.Labelling.Labelling(currentLanguage);
                lblMessage.Text = CULabelling.getString("PROD_NoEntryFound");
            }

        }

        /// <summary>
        /// Shared by both search image buttons, which are told apart by control ID. The keyword
        /// comes from the box beside the clicked button.
        /// </summary>
        protected void btnSearchAccessories_Click(object sender, ImageClickEventArgs e)
        {
            ImageButton oBtn = (ImageButton)sender;

            switch (oBtn.ID)
            {
                case "btnSearchAccessoriesNr":
                    _keyword = txtAccessoriesNr.Text;
                    _searchBy = "nr";
                    break;
                case "btnSearchAccessoriesName":
                    _keyword = txtAccessoriesName.Text;
                    _searchBy = "name";
                    break;
            }

            // A new search starts on the first page with the default sort. Removing the sort keys
            // makes searchAccessories fall back to product_name ascending.
            gvSearchAccessories.PageIndex = 0;
            this.ViewState.Remove("accessories_orderfield");
            this.ViewState.Remove("accessories_order");

            //search products
            searchAccessories();
        }

        protected void btnSearchCancel_Click(object sender, EventArgs e)
        {
            pnSearchResult.Visible = false;
        }

        /// <summary>
        /// Copies the clicked search result into the form and closes the panel. If the hidden
        /// product ID does not parse, nothing changes and the panel stays open.
        /// </summary>
        protected void gvSearchAccessories_SelectedIndexChanged(object sender, EventArgs e)
        {
            int _id = 0;

            if (gvSearchAccessories.SelectedRow != null && gvSearchAccessories.SelectedRow.Cells.Count > 0)
            {
                GridViewRow row = gvSearchAccessories.SelectedRow;
                HiddenField hfTemp = (HiddenField)row.FindControl("hfPROD_base_product_id");

                if (Int32.TryParse(hfTemp.Value, out _id))
                {
                    Model_PROD_base_Product _bSP = new Model_PROD_base_Product();
                    _bSP.__fk_language_id = ((ProductDetails)this.Page)._LanguageID;

                    if (_bSP._Read(_id))
                    {
                        txtAccessoriesNr.Text = _bSP.__product_nr;
                        txtAccessoriesName.Text = _bSP.__product_name;
                        hfAccessoriesID.Text = _bSP.__PROD_base_Product_id.ToString();
                    }

                    pnSearchResult.Visible = false;
                }
            }
        }

        /// <summary>
        /// Shortens descriptions in data rows and makes each row post back a Select command. In the
        /// header it localizes the sort links and marks the active one.
        /// </summary>
        protected void gvSearchAccessories_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            GridViewRow row = e.Row;
            string _description = "";

            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                DataRowView drv = e.Row.DataItem as DataRowView;

                _description = Utility.ToString(drv["description"]);

                // Descriptions are cut to 100 characters and "..." is always appended. For
                // example, 250 characters become 100 plus "...", and a 40-character text also gets
                // "...".
                if (_description.Length > 100)
                    _description = _description.Substring(0, 100);
                e.Row.Cells[3].Text = _description + "...";

                row.Attributes.Add("OnClick", Page.ClientScript.GetPostBackClientHyperlink(gvSearchAccessories, "Select$" + e.Row.RowIndex.ToString()));
            }

            if (e.Row.RowType == DataControlRowType.Header)
            {
                //multi language
                currentLanguage = ((ProductDetails)this.Page)._LanguageID;
                CULabelling = new Renmenex.Labelling.Labelling(currentLanguage);

                LinkButton _linkButton = (LinkButton)e.Row.FindControl("lnkSortproduct_nr");
                _linkButton.Text = CULabelling.getString("PROD_AccessoriesProductNr");

                _linkButton = (LinkButton)e.Row.FindControl("lnkSortproduct_name");
                _linkButton.Text = CULabelling.getString("PROD_AccessoriesProduct");

                _linkButton = (LinkButton)e.Row.FindControl("lnkSortdescription");
                _linkButton.Text = CULabelling.getString("PROD_Description");

                // The sort link IDs are "lnkSort" plus the sort field, so the active column's link
                // gets the CSS class "asc" or "desc" from the stored order.
                _linkButton = (LinkButton)e.Row.FindControl("lnkSort" + this.ViewState["accessories_orderfield"].ToString());
                if (_linkButton != null)
                    _linkButton.CssClass = this.ViewState["accessories_order"].ToString();
            }

        }

        /// <summary>
        /// The result table is not stored, so changing page reruns the search with the keyword and
        /// sort held in ViewState.
        /// </summary>
        protected void gvSearchAccessories_PageIndexChanging(object sender, GridViewPageEventArgs e)
        {
            gvSearchAccessories.PageIndex = e.NewPageIndex;
            searchAccessories();
        }

        /// <summary>
        /// Clicking the active column flips its direction, and clicking another column starts it
        /// ascending. For example, product_name asc clicked again becomes desc, while a click on
        /// product_nr gives product_nr asc.
        /// </summary>
        protected void gvSearchAccessories_Sorting(object sender, GridViewSortEventArgs e)
        {
            string _order = "";
            string _field = "";

            if (this.ViewState["accessories_order"] != null)
                _order = this.ViewState["accessories_order"].ToString();
            if (this.ViewState["accessories_orderfield"] != null)
                _field = this.ViewState["accessories_orderfield"].ToString();

            if (_field == e.SortExpression.ToString())
            {
                if (_order == "desc")
                    _order = "asc";
                else
                    _order = "desc";
            }
            else
                _order = "asc";

            this.ViewState["accessories_order"] = _order;
            this.ViewState["accessories_orderfield"] = e.SortExpression;

            //search products
            searchAccessories();
        }

        #region "  PopulateTree  "
        /// <summary>
        /// Adds one node per category row, with the category name (empty when NULL) as text and the
        /// category ID as value. Only nodes whose "childs" count is positive are marked to load
        /// children on demand.
        /// </summary>
        private void PopulateNodes(System.Data.DataTable dt, TreeNodeCollection nodes)
        {
            //Populate the child product categeory nodes from category datatable
            foreach (DataRow dr in dt.Rows)
            {
                string strName = "";
                if (dr["categoryName"] != System.DBNull.Value)
                    strName = dr["categoryName"].ToString();

                int _childs = System.Convert.ToInt32(dr["childs"]);

                TreeNode tn = new TreeNode(strName, dr["PROD_base_Category_id"].ToString());
                nodes.Add(tn);

                if (_childs > 0)
                    tn.PopulateOnDemand = true;
                else
                    tn.PopulateOnDemand = false;
            }
        }

        /// <summary>
        /// Fetches the categories under parent_id and attaches them below the expanded node.
        /// </summary>
        private void PopulateSubLevel(int parent_id, TreeNode parentNode)
        {
            Model_PROD_base_Category model = new Model_PROD_base_Category();
            model.__fk_language_id = ((ProductDetails)this.Page)._LanguageID;
            System.Data.DataTable dt = model._GetAccessoriesCategories(parent_id);

            PopulateNodes(dt, parentNode.ChildNodes);
        }

        /// <summary>
        /// Raised for nodes that PopulateNodes marked PopulateOnDemand, whose values are category
        /// IDs. The select-all root is never marked, so its empty value never reaches
        /// Convert.ToInt32.
        /// </summary>
        public void treeCategory_TreeNodePopulate(Object sender, TreeNodeEventArgs e)
        {
            PopulateSubLevel(System.Convert.ToInt32(e.Node.Value), e.Node);
        }

        /// <summary>
        /// Choosing a category clears any accessory picked earlier, so the next accessory must be
        /// searched within the new category. Focus moves to the number box.
        /// </summary>
        protected void treeCategory_SelectedNodeChanged(object sender, EventArgs e)
        {
            hfCategoryID.Value = treeCategory.SelectedNode.Value;
            txtAccessoriesNr.Text = "";
            txtAccessoriesName.Text = "";
            hfAccessoriesID.Text = "";
            txtAccessoriesNr.Focus();

            if (treeCategory.SelectedNode.Expanded == null || treeCategory.SelectedNode.Expanded == false)
            {
                if (treeCategory.SelectedNode.Expanded == true)
                    treeCategory.SelectedNode.Collapse();
            }
        }

        //iterates subnodes
        private string GetSubNodeIDList(TreeNode node, string s)
        {
            if (node == null)
                return "";

            if (node.Expanded == null || node.Expanded == false)
                node.Expand();

            s += "," + node.Value;
            foreach (TreeNode tn in node.ChildNodes)
            {
                s = GetSubNodeIDList(tn, s);
            }

            return s;
        }

        /// <summary>
        /// Depth-first search for a node by value that returns the first match, or null. Each node
        /// is expanded so its children can be searched, and a branch is collapsed again when it
        /// does not contain the match, so only the path to the result stays open.
        /// </summary>
        private TreeNode GetTheNodeByValue(TreeNodeCollection nodes, string value)
        {
            foreach (TreeNode tn1 in nodes)
            {
                if (tn1.Expanded == null || tn1.Expanded == false)
                    tn1.Expand();

                // Check if it is the node itself that we are looking for
                if (tn1.Value == value)
                    return tn1;

                // Check subnodes recursively.
                TreeNode tn = GetTheNodeByValue(tn1.ChildNodes, value);
                if (tn != null)
                    return tn;

                // Collapse the path if not found and continue.
                tn1.Collapse();
            }

            return null;
        }

        #endregion

        #region "  Function from ICooperate   "
        /// <summary>
        /// A hidden form counts as valid because Save then writes nothing. Otherwise an accessory
        /// must be chosen and the position must parse to 1–999. For example, "0" and "1000" fail
        /// and "12" passes.
        /// </summary>
        public bool IsValidate()
        {
            if (ulInput.Visible == false)
                return true;

            if (hfAccessoriesID.Text.Trim() == "")
                return false;

            int _pos = 0;
            if (!int.TryParse(txtPosition.Text.Trim(), out _pos))
                return false;

            if (_pos > 0 && _pos < 1000)
                return true;
            else
                return false;
        }

        /// <summary>
        /// Writes the current link and always ends in a redirect whose message key initAll later
        /// shows. A hidden form returns true without saving or redirecting.
        /// </summary>
        public bool Save()
        {
            if (ulInput.Visible == false)
                return true;

            bool _returnVal = false;
            bool _entryWasDeleted = false;

            //multi language
            currentLanguage = ((ProductDetails)this.Page)._LanguageID;
            CULabelling = new Renmenex.Labelling.Labelling(currentLanguage);

            lblMessage.Text = "";
            lblMessage.Attributes.Clear();

            Model_PROD_base_Product_Accessories model = new Model_PROD_base_Product_Accessories();

            model.__fk_PROD_base_Product_id = ((ProductDetails)this.Page)._ProductId;
            model.__active = true;
            model.__fk_Contact_Id_Created = Utility.GetLoginUserID(Request);
            model.__fk_Contact_Id_Modified = Utility.GetLoginUserID(Request);
            model.__fk_language_id = ((ProductDetails)this.Page)._LanguageID;

            int _pos = 0;
            // Unparsable fields fall back to 0 through TryParse. A link ID of 0 takes the branch
            // that skips the deleted check below.
            int.TryParse(txtPosition.Text, out _pos);
            model.__position = _pos;

            int _tmpID = 0;
            int.TryParse(hfProductAccessoriesID.Value, out _tmpID);
            model.__PROD_base_Product_Accessories_id = _tmpID;

            int _hfAccessoriesID = 0;
            int.TryParse(hfAccessoriesID.Text, out _hfAccessoriesID);
            model.__fk_PROD_base_Product_id_Accessories = _hfAccessoriesID;

            int _categoryID = 0;
            int.TryParse(hfCategoryID.Value, out _categoryID);
            model.__fk_PROD_base_Category_id = _categoryID;

            // An existing link is read again first. If it is now hidden, or can no longer be read,
            // the save is skipped and the redirect reports "delete".
            if (_tmpID > 0)
            {
                Model_PROD_base_Product_Accessories _tmpModel = new Model_PROD_base_Product_Accessories();
                _tmpModel.__PROD_base_Product_Accessories_id = _tmpID;
                _tmpModel.__fk_language_id = ((ProductDetails)this.Page)._LanguageID;

                if (_tmpModel._Read(_tmpID))
                    _entryWasDeleted = _tmpModel.__hide;
                else
                    _entryWasDeleted = true;
            }

            if (!_entryWasDeleted)
            {
                _returnVal = model._Save();
                hfProductAccessoriesID.Value = model.__PROD_base_Product_Accessories_id.ToString();
            }

            // The redirect carries the ID read back from the model after _Save, so "ok" reopens
            // the saved entry in edit mode.
            if (_returnVal)
                Utility.Redirect(this.Page, model.__PROD_base_Product_Accessories_id.ToString(), "ok");
            else
            {
                if (_entryWasDeleted)
                    Utility.Redirect(this.Page, model.__PROD_base_Product_Accessories_id.ToString(), "delete");
                else
                    Utility.Redirect(this.Page, model.__PROD_base_Product_Accessories_id.ToString(), "error");
            }

            return _returnVal;
        }

        /// <summary>
        /// Reload and Clear both rerun initAll, rebinding the list and reapplying the mode chosen
        /// by the detail ID.
        /// </summary>
        public bool Reload()
        {
            initAll();
            return true;
        }

        public bool Clear()
        {
            initAll();
            return true;
        }
        #endregion

        /// <summary>
        /// Deletes only when a link ID is loaded. A successful delete redirects with an empty ID
        /// and the "delete" key. Otherwise execution continues and the confirmation panel is
        /// hidden.
        /// </summary>
        protected void btnComfirmDelete_Delete_Click(object sender, EventArgs e)
        {
            if (!string.IsNullOrEmpty(hfProductAccessoriesID.Value))
            {
                Model_PROD_base_Product_Accessories _model = new Model_PROD_base_Product_Accessories();

                _model.__fk_Contact_Id_Modified = Utility.GetLoginUserID(Request);
                _model.__fk_language_id = ((ProductDetails)this.Page)._LanguageID;

                int _tmpID = 0;
                int.TryParse(hfProductAccessoriesID.Value, out _tmpID);
                _model.__PROD_base_Product_Accessories_id = _tmpID;

                _model.__fk_PROD_base_Product_id = ((ProductDetails)this.Page)._ProductId;

                //delete
                if (_model._Delete())
                {
                    Utility.Redirect(this.Page, "", "delete");
                }
            }

            pnlComfirmDelete.Visible = false;
        }

        protected void btnComfirmDelete_Cancel_Click(object sender, EventArgs e)
        {
            ShowConfirmDeletePanel(false);
        }

        /// <summary>
        /// While the confirmation panel is shown, Save, Cancel and Delete are disabled, so only the
        /// panel's own buttons act.
        /// </summary>
        private void ShowConfirmDeletePanel(bool isShow)
        {
            pnlComfirmDelete.Visible = isShow;
            btnSave.Enabled = !isShow;
            btnCancel.Enabled = !isShow;
            btnDelete.Enabled = !isShow;
        }
    }
}
