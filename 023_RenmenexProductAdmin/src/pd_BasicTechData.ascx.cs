/*
 * Code-behind for a user control that edits a product's basic technical data (active flag, product
 * and accessories switches, number and name) and searches products by name or number. It runs only
 * on a ProductDetails page and casts Page to that type throughout, so hosting it anywhere else
 * throws on the first cast. Saving, clearing, deleting and reloading are handed to the page, which
 * keeps the current product, its id and the language. Search keyword, search mode and grid sort
 * live in ViewState, so paging and sorting postbacks can rerun the same query. A single hit, a
 * grid selection or an empty result ends in a redirect to this same path with query-string
 * parameters.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Renmenex.Product;
using Renmenex.Labelling;

namespace Renmenex.ProductAdmin
{
    public class pd_BasicTechData : System.Web.UI.UserControl
    {
        #region variabeln
        /// <summary>
        /// Built again in each method that needs text rather than reused: UI captions use the
        /// user's UI language, while search results and grid headers use the page's language id.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        protected int currentLanguage;
        /// <summary>
        /// Product shown in the form; a new request starts with null, and loadProductData falls
        /// back to the page's product.
        /// </summary>
        protected Model_PROD_base_Product mProduct;

        protected Panel pnSearchResult;
        protected HtmlGenericControl ltSearchTitleLabel;
        protected HtmlGenericControl ltSearchResult;
        protected ImageButton imbSearchClose;
        protected GridView gvProducts;
        protected Button btnSearchCancel;
        protected Label lbMessage;
        protected HtmlGenericControl ltBasicTechTitle;
        protected Literal ltProductId;
        protected TextBox txtProductID;
        protected Literal ltActive;
        protected CheckBox cbActive;
        protected Literal ltProduct;
        protected CheckBox cbProduct;
        protected Literal ltAccessories;
        protected CheckBox cbAccessories;
        protected Literal ltProductNumber;
        protected TextBox txtProductNr;
        protected ImageButton btnSearchProductNr;
        protected RequiredFieldValidator reqProductNr;
        protected Literal ltProductName;
        protected TextBox txtProductName;
        protected ImageButton btnSearchProductName;
        protected Button btnSave;
        protected Button btnCancel;
        protected Button btnDelete;
        protected Panel pnlComfirmDelete;
        protected Label lblConfirmDelete;
        protected ImageButton ImageButton4;
        protected Literal lblConfirmDeleteEntry;
        protected Button btnComfirmDelete_Delete;
        protected Button btnComfirmDelete_Cancel;

        /// <summary>
        /// Get/Set Search By Name or nr
        /// </summary>
        protected string _searchBy
        {
            // Returns "name" when nothing is stored, so a search with no mode set runs as a name
            // search.
            get
            {
                if (ViewState["searchBy"] == null || ViewState["searchBy"].ToString() == "")
                    return "name";
                return ViewState["searchBy"].ToString();
            }
            // Empty strings are ignored, so an empty value leaves the earlier mode in place.
            set
            {
                if (value != "")
                    ViewState["searchBy"] = value;
            }
        }
        /// <summary>
        /// Get/Set the keyword
        /// </summary>
        protected string _keyword
        {
            // Null or empty in ViewState both read as "", which searchProduct treats as no search.
            get
            {
                if (ViewState["keyword"] == null || ViewState["keyword"].ToString() == "")
                    return "";
                return ViewState["keyword"].ToString();
            }
            // An empty search box does not clear the stored keyword, so a search with an empty box
            // reruns the earlier keyword if one was stored.
            set
            {
                if (value != "")
                    ViewState["keyword"] = value;
            }
        }
        #endregion

        protected void Page_Load(object sender, EventArgs e)
        {
            // Captions and field values are only assigned on the first request; later postbacks
            // depend on the controls keeping their own state between requests.
            if (!IsPostBack)
            {
                initLabelling();
                loadProductData();
            }
        }
        #region initLabelling
        private void initLabelling()
        {
            // Kept in a field for later use; the captions below ignore it and use the UI language
            // id instead.
            currentLanguage = ((ProductDetails)this.Page)._LanguageID;
            CULabelling = new Renmenex.Labelling.Labelling(Renmenex.ContentUpdate.Identity.UILanguageId);
            btnCancel.Text = CULabelling.getString("PROD_Cancel");
            btnDelete.Text = CULabelling.getString("PROD_Delete");
            btnSave.Text = CULabelling.getString("PROD_Save");
            ltAccessories.Text = CULabelling.getString("PROD_Accessories");
            ltActive.Text = CULabelling.getString("PROD_Active");
            ltProduct.Text = CULabelling.getString("PROD_Product");
            ltProductId.Text = CULabelling.getString("PROD_ProductID");
            ltProductName.Text = CULabelling.getString("PROD_ProductName");
            ltProductNumber.Text = CULabelling.getString("PROD_ProductNr");
            ltBasicTechTitle.InnerText = CULabelling.getString("PROD_BasicTechnicalData");
            ltSearchTitleLabel.InnerText = CULabelling.getString("PROD_ProductSearch");
            reqProductNr.ErrorMessage = CULabelling.getString("PROD_CorrectVal");

            // The confirm panel reuses the Delete and Cancel keys, so its captions match the main
            // buttons.
            lblConfirmDelete.Text = CULabelling.getString("PROD_Delete");
            lblConfirmDeleteEntry.Text = CULabelling.getString("PROD_ConfirmDeleteEntry");
            btnComfirmDelete_Delete.Text = CULabelling.getString("PROD_Delete");
            btnComfirmDelete_Cancel.Text = CULabelling.getString("PROD_Cancel");
        }

        #endregion
        #region click
        /// <summary>
        /// Passes the save to the hosting page instead of calling this control's Save directly.
        /// </summary>
        protected void btnSave_Click(object sender, EventArgs e)
        {
            ((ProductDetails)this.Page).Save();

        }

        #endregion
        /// <summary>
        /// Save
        /// </summary>
        /// <returns></returns>
        public bool Save()
        {
            // Uses the page's current product so an existing record is updated; with none, a new
            // model is filled and saved as a new entry.
            Model_PROD_base_Product prod = ((ProductDetails)this.Page)._Product;
            if (prod == null)
                prod = new Model_PROD_base_Product();
            // Nothing is written when all five form values match the product, and the call still
            // counts as success.
            if (isNoDataChanged(prod))
                return true;

            // Copies the form into the model before _Save; a failed save returns false and leaves
            // the page's product and the form unchanged.
            setData(prod);
            if (prod._Save())
            {
                ((ProductDetails)this.Page)._Product = prod;
                ((ProductDetails)this.Page)._ProductId = prod.__PROD_base_Product_id;
                // Refreshes the form from the saved product, which now has its id, so the id box
                // fills and Delete becomes enabled.
                loadProductData();
                ((ProductDetails)this.Page).ReloadProduct();
                return true;
            }
            return false;
        }

        /// <summary>
        /// change data
        /// </summary>
        /// <param name="prod"></param>
        /// <returns></returns>
        private bool isNoDataChanged(Model_PROD_base_Product prod)
        {
            // Starts true and flips to false on the first of the five fields that differs; true
            // therefore means nothing changed.
            bool isChange = true;
            if (prod.__active != cbActive.Checked)
                isChange = false;
            if (prod.__product_switch != cbProduct.Checked)
                isChange = false;
            if (prod.__accessories_switch != cbAccessories.Checked)
                isChange = false;
            if (prod.__product_nr != txtProductNr.Text)
                isChange = false;
            if (prod.__product_name != txtProductName.Text)
                isChange = false;
            return isChange;
        }

        private void setData(Model_PROD_base_Product prod)
        {
            // The id is reset to 0 only when the id box is empty; otherwise the id already on the
            // model is kept.
            if (txtProductID.Text == "")
                prod.__PROD_base_Product_id = 0;
            prod.__fk_language_id = ((ProductDetails)this.Page)._LanguageID;
            prod.__active = cbActive.Checked;
            prod.__product_switch = cbProduct.Checked;
            prod.__accessories_switch = cbAccessories.Checked;
            prod.__product_name = txtProductName.Text;
            prod.__product_nr = txtProductNr.Text;
            // Created and modified contact are both set to the logged-in user on every save,
            // including updates.
            prod.__fk_Contact_Id_Created = Utility.GetLoginUserID(Request);
            prod.__fk_Contact_Id_Modified = Utility.GetLoginUserID(Request);
        }

        /// <summary>
        /// Load Product Information
        /// </summary>
        private void loadProductData()
        {
            // Only falls back to the page's product when no product was set earlier in this
            // request.
            if (mProduct == null)
                mProduct = ((ProductDetails)this.Page)._Product;
            // An id of 0 is treated as no saved product: the fields are left as they are and
            // Delete stays disabled.
            if (mProduct != null && mProduct.__PROD_base_Product_id != 0)
            {
                cbAccessories.Checked = mProduct.__accessories_switch;
                cbActive.Checked = mProduct.__active;
                cbProduct.Checked = mProduct.__product_switch;
                txtProductID.Text = mProduct.__PROD_base_Product_id.ToString();
                txtProductName.Text = mProduct.__product_name;
                txtProductNr.Text = mProduct.__product_nr;

                btnDelete.Enabled= true;
            }
            else
                btnDelete.Enabled = false;
        }

        protected void btnCancel_Click(object sender, EventArgs e)
        {
            // Resets the form rather than restoring the saved values.
            ClearProductInfo();
        }

        public void ClearProductInfo()
        {
            cbActive.Checked = false;
            cbProduct.Checked = false;
            cbAccessories.Checked = false;
            txtProductID.Text = "";
            txtProductName.Text = "";
            txtProductNr.Text = "";
            btnDelete.Enabled= false;

            lbMessage.Text = "";
            // Clears the attributes too, so the red style set after a delete does not carry over
            // to later messages.
            lbMessage.Attributes.Clear();

            ((ProductDetails)this.Page).Clear();
        }

        protected void btnDelete_Click(object sender, EventArgs e)
        {
            // Only shows the confirm panel; the delete happens in btnComfirmDelete_Delete_Click.
            pnlComfirmDelete.Visible = true;
        }

        #region Search Product
        /// <summary>
        /// Search Product
        /// </summary>
        private void searchProduct()
        {
            // An empty keyword does nothing at all: no grid, no message and no redirect.
            if (_keyword != "")
            {
                DataTable dt = null;
                ActsProduct act = new ActsProduct();
                int prodId = 0;
                bool resultTable = false;

                //Sorting
                string orderBy = "";
                string orderField = "";
                // Sort settings come from ViewState because paging and sorting postbacks call this
                // method again.
                if (this.ViewState["product_orderfield"] != null)
                    orderField = this.ViewState["product_orderfield"].ToString();
                if (this.ViewState["product_order"] != null)
                    orderBy = this.ViewState["product_order"].ToString();

                // The mode chooses the query and its default sort column: name mode sorts by
                // product_name, number mode by product_nr.
                if (_searchBy == "name")
                {
                    dt = act.searchProductByName(_keyword, ((ProductDetails)this.Page)._LanguageID);
                    if (dt != null && dt.Rows.Count > 0)
                    {
                        //just have 1 product is suitable condition,and jump to new product detail page.
                        if (dt.Rows.Count == 1)
                        {
                            // Exactly one match skips the grid: the product is read and the
                            // browser is sent to it, keeping the current subtab or using "0".
                            prodId = Utility.ToInt32(dt.Rows[0]["PROD_base_product_id"]);
                            mProduct = new Model_PROD_base_Product();
                            if (mProduct._Read(prodId))
                            {
                                string subtabId = "0";
                                if (Request.QueryString["subtab"] != null)
                                    subtabId = Request.QueryString["subtab"];
                                // Response.Redirect with only a URL ends the response, so nothing
                                // after it runs when the read works.
                                Response.Redirect(this.Request.Url.AbsolutePath + string.Format("?prodid={0}&subtab={1}", prodId, subtabId));
                            }
                        }
                        //Maybe have more than 1 product is suitable condition,show search result on the page.
                        else
                        {
                            // Several matches go to the grid; the first search after a reset sorts
                            // ascending on the mode's column and stores that in ViewState for the
                            // header and later toggles.
                            resultTable = true;
                            //Sorting
                            if (string.IsNullOrEmpty(orderField))
                            {
                                this.ViewState["product_order"] = orderBy = "asc";
                                this.ViewState["product_orderfield"] = orderField = "product_name";
                            }
                            // DefaultView.Sort takes "column direction", e.g. "product_name asc",
                            // so the stored field must be a column of the result table.
                            dt.DefaultView.Sort = orderField + " " + orderBy;
                        }

                    }
                }
                else if (_searchBy == "nr")
                {
                    dt = act.searchProductByNr(_keyword, ((ProductDetails)this.Page)._LanguageID);
                    if (dt != null && dt.Rows.Count > 0)
                    {
                        //just have 1 product is suitable condition,and jump to new product detail page.
                        if (dt.Rows.Count == 1)
                        {
                            prodId = Utility.ToInt32(dt.Rows[0]["PROD_base_product_id"]);
                            mProduct = new Model_PROD_base_Product();
                            // Unlike the name branch, this sets the language on the model before
                            // reading.
                            mProduct.__fk_language_id = ((ProductDetails)this.Page)._LanguageID;
                            if (mProduct._Read(prodId))
                            {
                                string subtabId = "0";
                                if (Request.QueryString["subtab"] != null)
                                    subtabId = Request.QueryString["subtab"];
                                Response.Redirect(this.Request.Url.AbsolutePath + string.Format("?prodid={0}&subtab={1}", prodId, subtabId));
                            }
                        }
                        //Maybe have more than 1 product is suitable condition,show search result on the page.
                        else
                        {
                            resultTable = true;
                            //Sorting
                            if (string.IsNullOrEmpty(orderField))
                            {
                                this.ViewState["product_order"] = orderBy = "asc";
                                this.ViewState["product_orderfield"] = orderField = "product_nr";
                            }
                            dt.DefaultView.Sort = orderField + " " + orderBy;
                        }
                    }
                }
                //show search result on the page .
                if (dt != null && resultTable)
                {
                    // Binds the table itself, but with DefaultView.Sort set the grid binds to the
                    // sorted view.
                    gvProducts.DataSource = dt;
                    gvProducts.DataBind();

                    //Labelling
                    currentLanguage = ((ProductDetails)this.Page)._LanguageID;
                    CULabelling = new Renmenex.Labelling.Labelling(currentLanguage);
                    // The label text is used as a format string, so the row count replaces its
                    // {0}; with 12 rows it reads as that text with 12 filled in.
                    string labelString = CULabelling.getString("PROD_result{0}");
                    ltSearchResult.InnerText = string.Format(labelString, dt.Rows.Count);

                    pnSearchResult.Visible = true;
                }
                else if (dt != null)
                {
                    string subtabId = "0";
                    if (Request.QueryString["subtab"] != null)
                        subtabId = Request.QueryString["subtab"];
                    //press search button but no any condition to search
                    Response.Redirect(this.Request.Url.AbsolutePath + string.Format("?msg={0}&subtab={1}&{2}={3}", "searchempty", subtabId, _searchBy, HttpUtility.UrlEncode(_keyword)));
                }
            }
        }

        protected void btnSearchProductNr_Click(object sender, ImageClickEventArgs e)
        {
            _keyword = txtProductNr.Text;
            _searchBy = "nr";

            // A new search starts on page one with the default sort, since the old sort keys are
            // removed before searchProduct runs.
            gvProducts.PageIndex = 0;
            this.ViewState.Remove("product_orderfield");
            this.ViewState.Remove("product_order");
            this.searchProduct();
        }

        protected void btnSearchProductName_Click(object sender, ImageClickEventArgs e)
        {
            // Same as the number search but in name mode with the name box as keyword.
            _keyword = txtProductName.Text;
            _searchBy = "name";

            gvProducts.PageIndex = 0;
            this.ViewState.Remove("product_orderfield");
            this.ViewState.Remove("product_order");
            this.searchProduct();
        }

        #endregion

        protected void btnSearchCancel_Click(object sender, EventArgs e)
        {
            // Only hides the panel; keyword, mode and sort stay in ViewState.
            pnSearchResult.Visible = false;
        }

        protected void gvProducts_SelectedIndexChanged(object sender, EventArgs e)
        {
            int PROD_base_product_id = 0;
            // Rows post back here through the onclick set in gvProducts_RowDataBound; the id comes
            // from a hidden field in the row template.
            if (gvProducts.SelectedRow != null && gvProducts.SelectedRow.Cells.Count > 0)
            {
                GridViewRow gvr = gvProducts.SelectedRow;
                HiddenField hf = (HiddenField)gvr.FindControl("hfPROD_base_product_id");
                if (Int32.TryParse(hf.Value, out PROD_base_product_id))
                {
                    mProduct = new Model_PROD_base_Product();
                    mProduct.__fk_language_id = ((ProductDetails)this.Page)._LanguageID;
                    // When the read works, the page's product and id are set and the redirect ends
                    // the request; the panel is hidden only when the read fails.
                    if (mProduct._Read(PROD_base_product_id))
                    {
                        ((ProductDetails)this.Page)._Product = mProduct;
                        ((ProductDetails)this.Page)._ProductId = PROD_base_product_id;

                        string subtabId = "0";
                        if (Request.QueryString["subtab"] != null)
                            subtabId = Request.QueryString["subtab"];
                        Response.Redirect(this.Request.Url.AbsolutePath + string.Format("?prodid={0}&subtab={1}", PROD_base_product_id, subtabId));
                    }
                    pnSearchResult.Visible = false;
                }
            }
        }

        /// <summary>
        /// Fills rows as the grid binds; the header code relies on searchProduct having stored a
        /// sort field before binding.
        /// </summary>
        protected void gvProducts_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            GridViewRow gvThisRow = e.Row;
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                DataRowView rowView = e.Row.DataItem as DataRowView;
                string description = Utility.ToString(rowView["description"]);
                // The fourth cell shows the description cut to 100 characters by
                // Utility.TruncateText.
                e.Row.Cells[3].Text = Utility.TruncateText(description, 100);
            }
            if (e.Row.RowType == DataControlRowType.Header)
            {
                currentLanguage = ((ProductDetails)this.Page)._LanguageID;
                CULabelling = new Renmenex.Labelling.Labelling(currentLanguage);
                LinkButton lbtn = (LinkButton)e.Row.FindControl("lnkSortproduct_nr");
                lbtn.Text = CULabelling.getString("PROD_ProductNr");

                lbtn = (LinkButton)e.Row.FindControl("lnkSortproduct_name");
                lbtn.Text = CULabelling.getString("PROD_ProductName");

                lbtn = (LinkButton)e.Row.FindControl("lnkSortdescription");
                lbtn.Text = CULabelling.getString("PROD_Description");

                // Sort links are named "lnkSort" plus the column, so with product_name sorted
                // descending lnkSortproduct_name gets the CSS class "desc".
                lbtn = (LinkButton)e.Row.FindControl("lnkSort" + this.ViewState["product_orderfield"].ToString());
                if (lbtn != null)
                    lbtn.CssClass = this.ViewState["product_order"].ToString();
            }
            else if (gvThisRow.RowType != DataControlRowType.Pager)
            {
                // Every row that is not a header or pager posts "Select$index" for the grid when
                // clicked, which raises SelectedIndexChanged for that row.
                gvThisRow.Attributes.Add("OnClick", this.Page.ClientScript.GetPostBackClientHyperlink(this.gvProducts, "Select$" + e.Row.RowIndex.ToString()));
            }
        }

        protected void gvProducts_PageIndexChanging(object sender, GridViewPageEventArgs e)
        {
            // The grid keeps no data between postbacks, so the search is run again to bind the new
            // page.
            gvProducts.PageIndex = e.NewPageIndex;
            searchProduct();
        }

        protected void gvProducts_Sorting(object sender, GridViewSortEventArgs e)
        {
            string orderBy = "";
            string orderField = "";
            if (this.ViewState["product_order"] != null)
                orderBy = this.ViewState["product_order"].ToString();
            if (this.ViewState["product_orderfield"] != null)
                orderField = this.ViewState["product_orderfield"].ToString();

            // Clicking the current column toggles direction; another column starts ascending. E.g.
            // product_name asc, clicking product_name gives desc, then clicking product_nr gives
            // product_nr asc.
            if (orderField == e.SortExpression.ToString())
            {
                if (orderBy == "desc")
                    orderBy = "asc";
                else
                    orderBy = "desc";
            }
            else
                orderBy = "asc";

            this.ViewState["product_order"] = orderBy;
            // The sort expression is stored as the field and later used both as a DataView column
            // and in the "lnkSort" link name.
            this.ViewState["product_orderfield"] = e.SortExpression;
            searchProduct();
        }


        protected void btnComfirmDelete_Delete_Click(object sender, EventArgs e)
        {
            ((ProductDetails)this.Page).Delete();
            pnlComfirmDelete.Visible = false;
        }

        protected void btnComfirmDelete_Cancel_Click(object sender, EventArgs e)
        {
            pnlComfirmDelete.Visible = false;
        }

        /// <summary>
        /// Chooses the message text by key; an unknown key leaves the label unchanged.
        /// </summary>
        public void ShowMessage(string messageType)
        {
            currentLanguage = ((ProductDetails)this.Page)._LanguageID;
            CULabelling = new Renmenex.Labelling.Labelling(currentLanguage);
            // With no product on the page, an empty model is used so the "save" text can still be
            // built.
            Model_PROD_base_Product prod = ((ProductDetails)this.Page)._Product;
            if (prod == null)
                prod = new Model_PROD_base_Product();
            switch (messageType)
            {
                case "save":
                    {
                        lbMessage.Text = CULabelling.getString("PROD_Entry") + " " + prod.__PROD_base_Product_id.ToString() + " " + CULabelling.getString("PROD_SavedSuccessfully");
                        break;
                    }
                case "delete":
                    {
                        lbMessage.Text = CULabelling.getString("PROD_EntryWasDeleted");
                        // Only the delete message sets a red style; ClearProductInfo removes it
                        // again.
                        lbMessage.Attributes.Add("style", "color:red;");
                        break;
                    }
                case "error":
                    {
                        lbMessage.Text = CULabelling.getString("PROD_SaveDataError");
                        break;
                    }
                case "searchempty":
                    {
                        lbMessage.Text = CULabelling.getString("PROD_NoEntryFound");
                        // Puts the failed keyword back into the box matching the mode in the
                        // redirect URL and focuses it; the name key is checked first.
                        if (!string.IsNullOrEmpty(Request.QueryString["name"]))
                        {
                            txtProductName.Text = HttpUtility.UrlDecode(Request.QueryString["name"]);
                            txtProductName.Focus();
                        }
                        else if (!string.IsNullOrEmpty(Request.QueryString["nr"]))
                        {
                            txtProductNr.Text = HttpUtility.UrlDecode(Request.QueryString["nr"]);
                            txtProductNr.Focus();
                        }
                        break;
                    }
                default:
                    break;
            }
        }
    }
}
