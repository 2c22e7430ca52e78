/*
 * Runs a four-step wizard in a MultiView that creates, adjusts or deletes a product-based contact
 * search category and then assigns contacts to it. Step 1 picks an existing category, or "-1" for
 * a new one. Step 2 shows and edits the products of the order linked to that category. Step 3
 * searches contacts who match those products and saves the category. Step 4 writes the contact
 * type and runs the assignment. Between postbacks, state lives only in ViewState: "orderid" is the
 * order whose products define the search, and "CatTopicID" is a newly created category. Each
 * handler rebuilds the Shop.Order from "orderid" before using it.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using Renmenex.Labelling;
using Renmenex.Shop;
using Renmenex.Contact;
using Renmenex.Utility;
using Renmenex.ContentUpdate;
using Renmenex.ContentUpdate.UI;
using Renmenex.ContentUpdate.UI.EditorControls;

namespace Renmenex.Contact.UI.tool.Address.controls
{
    /// <summary>
    /// Page_Load recreates every object field on every request, so a value assigned to a field in
    /// one postback is gone in the next unless it is also put in ViewState or a control.
    /// </summary>
    public class ProductCategoriesSearchControl : System.Web.UI.UserControl
    {
        //global variabels

        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// Built from the language id as a string, while CULabelling takes the int. The contact
        /// grids take their column headers from this one.
        /// </summary>
        protected Labelling DBLabelling;
        private Utility Util = new Utility();
        /// <summary>
        /// Runs the contact search in SearchContacts by calling ProductContact with the two id
        /// lists built from the order.
        /// </summary>
        protected Contact Contact;
        /// <summary>
        /// Links a category value to its order id through getSearchID and setSearchID, and clears a
        /// category's contacts on delete.
        /// </summary>
        protected Categories SelectionCategories;
        protected SearchTopic searchTopic;
        /// <summary>
        /// The order whose products define the search. It is the empty order from Page_Load until a
        /// handler reloads it from ViewState["orderid"].
        /// </summary>
        private Shop.Order Order;
        protected Products products;
        /// <summary>
        /// Filled only in SearchContacts, with the result of the last contact search.
        /// </summary>
        protected DataSet DSSearch;


        /// <summary>
        /// Stays 0 when reading Identity.UILanguageId throws. It is passed to both labelling
        /// objects, the product search and new topics.
        /// </summary>
        protected int MaskLanguage;
        /// <summary>
        /// Copied into txbContactType on the first request. There, "1" selects the people grid in
        /// changeGrid and any other value selects the companies grid.
        /// </summary>
        protected string FormType;

        /// <summary>
        /// Set in Labelling and put in front of the selected category's name in the step labels and
        /// in CategoriesTextBox.
        /// </summary>
        protected string CategoriesLabel;
        /// <summary>
        /// The intro texts for steps 2 and 3. MultiView_ActiveViewChanged chooses the Update or New
        /// variant depending on whether the selected value is "-1".
        /// </summary>
        protected string ViewPart2IntroUpdate;
        protected string ViewPart3IntroUpdate;
        protected string ViewPart2IntroNew;
        protected string ViewPart3IntroNew;

        /// <summary>
        ///Hiddenfield with de searchtype
        /// </summary>
        protected TextBox txbContactType;
        #region user controls

        protected Panel CategoryPanel;
        protected HtmlGenericControl CategoriesTitle;

        protected HtmlTableCell ViewTab1;
        protected LinkButton ViewPart1LinkButton;

        protected HtmlTableCell ViewTab2;
        protected LinkButton ViewPart2LinkButton;

        protected HtmlTableCell ViewTab3;
        protected LinkButton ViewPart3LinkButton;

        protected HtmlTableCell ViewTab4;
        protected LinkButton ViewPart4LinkButton;

        protected MultiView MultiView;

        protected View ViewPart1;
        protected HtmlGenericControl ViewPart1IntroLabel;
        protected RadioButtonList CategoriesRadioButtonList;
        protected Button ViewPart1NextButton;

        protected View ViewPart2;
        protected HtmlGenericControl ViewPart2IntroLabel;
        protected HtmlGenericControl ViewPart2CategoriesLabel;
        protected Button ViewPart2BackButton;
        protected Button ViewPart2NextButton;
        protected Button DeleteButton;

        protected HtmlGenericControl Div1;
        protected HtmlGenericControl ProductHeaderItem;

        protected HtmlGenericControl NewOrder;
        protected ImageButton NewImageButton;
        protected HtmlGenericControl OrderPanel;

        protected HtmlGenericControl OrderProductPanel;
        protected GridView ProductGrid;

        protected HtmlGenericControl ProductSearchPanel;
        protected HtmlGenericControl ProductTitleSearchLabel;
        protected ImageButton ImageButton1;
        protected Label ArtNrSearchLabel;
        protected TextBox ArtNrSearchTextBox;
        protected Label ManufacturerSearchLabel;
        protected DropDownList ManufacturerSearchDropDownList;
        protected Label TitleSearchLabel;
        protected TextBox TitleSearchTextBox;
        protected Label PromotionsSearchLabel;
        protected HtmlInputCheckBox PromotionsSearchCheckBox;
        protected Button ProductSearchButton;
        protected Button ProductCancelButton;
        protected infocontrols_CategoryOverview SearchCategoryOverview;

        protected HtmlGenericControl SearchResultGridDiv;
        protected GridView SearchResultGrid;

        protected View ViewPart3;
        protected HtmlGenericControl ViewPart3IntroLabel;
        protected HtmlGenericControl ViewPart3CategoriesLabel;
        protected HtmlGenericControl NewCategoriesLabel;
        protected TextBox CategoriesTextBox;
        protected Button ViewPart3BackButton;
        protected Button ViewPart3NextButton;

        protected Label SearchMessageLabel;
        protected GridView PeopleGrid;
        protected GridView CompaniesGrid;

        protected View ViewPart4;
        protected HtmlGenericControl ViewPart4IntroLabel;
        protected HtmlGenericControl ViewPart4CategoriesLabel;
        protected HtmlGenericControl CategoryContactLabel;
        protected DropDownList CategoryContactDropDown;
        protected Button ViewPart4BackButton;
        protected Button GenerateButton;

        protected HtmlGenericControl DeletePanel;
        protected HtmlGenericControl DeleteTitleLabel;
        protected ImageButton DeleteCloseImageButton;
        protected HtmlGenericControl DeleteTextLabel;
        protected HtmlGenericControl DeleteCategoryLabel;
        protected Button DeleteDeleteButton;
        protected Button DeleteCancelButton;
        #endregion

        #region Events

        /// <summary>
        /// The order matters. The language is read first, because both labelling objects need it.
        /// Labelling must run before the control renders. The first-request setup needs the Order
        /// created here.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            // Falls back to 0 so that the labelling objects still get a language when no identity
            // is available.
            MaskLanguage = 0;
            try
            {
                MaskLanguage = Identity.UILanguageId;
            }
            catch (Exception ex)
            {
            }
            FormType = "1";
            // The "AddressType" setting always replaces the initial "1". A non-empty "ct" query
            // value then wins over it; for example, ?ct=2 gives "2", which shows the companies
            // grid.
            FormType = Renmenex.ContentUpdate.Utility.GetSettingValue("AddressType");

            if (Request.QueryString["ct"] != null && Request.QueryString["ct"] != "")
            {
                FormType = Request.QueryString["ct"];
            }

            this.Contact = new Contact();
            // A fresh empty order. ProductGridInit binds it whenever ViewState holds no "orderid".
            this.Order = new Shop.Order();
            this.products = new Products();
            this.SelectionCategories = new Categories();
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            DBLabelling = new Labelling(MaskLanguage.ToString());
            // Runs on every request, because the intro strings held in fields are not kept between
            // postbacks.
            this.Labelling();

            // Done only on the first request. Later requests keep the view index, the hidden
            // contact type and the list items through view state.
            if (!Page.IsPostBack)
            {

                MultiView.ActiveViewIndex = 0;
                txbContactType.Text = FormType;
                ProductGridInit();

                fillFields();
            }
        }

        /// <summary>
        /// Fill te layout with the rigt labels
        /// </summary>
        private void Labelling()
        {
            // Mixes fixed German texts with texts looked up by key in CULabelling and DBLabelling.
            CategoriesTitle.InnerText = "Kategorie erstellen / anpassen / zuteilen";

            ViewPart1LinkButton.Text = "1. Schritt";
            ViewPart2LinkButton.Text = "2. Schritt";
            ViewPart3LinkButton.Text = "3. Schritt";
            ViewPart4LinkButton.Text = "4. Schritt";

            CategoriesLabel = "gewählte Kategorie: ";
            //ViewPart1
            ViewPart1IntroLabel.InnerHtml = "Wählen Sie, ob Sie eine neue Kategorie erstellen oder eine bestehende Kategorie anpassen möchten.";
            ViewPart1NextButton.Text = "weiter";

            //ViewPart2
            ViewPart2IntroUpdate = "Die Kategorie kann hier angepasst oder gelöscht werden.";
            ViewPart2IntroNew = "Seben Sie eine Suchkriterium ein und klicken Sie auf \"weiter\"";
            DeleteButton.Text = CULabelling.getString("DeleteButton");
            ViewPart2BackButton.Text = "zurück";
            ViewPart2NextButton.Text = "weiter";

            //ViewPart3
            ViewPart3IntroUpdate = "Überprüfen Sie das Suchresultat...";
            ViewPart3IntroNew = "Überprüfen Sie das Suchresultat und geben Sie einen Name für die zu erstellende Kategorie ein";
            NewCategoriesLabel.InnerText = CULabelling.getString("NewCategoryLabel");
            ViewPart3BackButton.Text = "zurück";
            ViewPart3NextButton.Text = "weiter";

            // These column indexes have to match the grid markup. PeopleGrid needs at least five
            // columns and CompaniesGrid at least four; the last one of each is left without a
            // header.
            PeopleGrid.Columns[0].HeaderText = DBLabelling.GetString("SurName");
            PeopleGrid.Columns[1].HeaderText = DBLabelling.GetString("FirstName");
            PeopleGrid.Columns[2].HeaderText = DBLabelling.GetString("City");
            PeopleGrid.Columns[3].HeaderText = DBLabelling.GetString("EMail");
            PeopleGrid.Columns[4].HeaderText = "";

            CompaniesGrid.Columns[0].HeaderText = DBLabelling.GetString("Company");
            CompaniesGrid.Columns[1].HeaderText = DBLabelling.GetString("Address1");
            CompaniesGrid.Columns[2].HeaderText = DBLabelling.GetString("City");
            CompaniesGrid.Columns[3].HeaderText = "";

            ProductHeaderItem.InnerText = "Produkte";

            // Column 0 of the product grid gets no header text here.
            ProductGrid.Columns[1].HeaderText = CULabelling.getString("ArtNrLabel");
            ProductGrid.Columns[2].HeaderText = CULabelling.getString("ProductLabel");
            ProductGrid.Columns[3].HeaderText = CULabelling.getString("PriceLabel");

            ProductTitleSearchLabel.InnerText = CULabelling.getString("SearchProductLabel");
            ArtNrSearchLabel.Text = CULabelling.getString("ArtNrLabel");
            ManufacturerSearchLabel.Text = CULabelling.getString("ManufacturerLabel");
            PromotionsSearchLabel.Text = CULabelling.getString("SpecialOfferLabel");
            TitleSearchLabel.Text = CULabelling.getString("TitleLabel");

            ProductSearchButton.Text = CULabelling.getString("SearchButton");
            ProductCancelButton.Text = CULabelling.getString("CancelButton");
            NewImageButton.AlternateText = CULabelling.getString("NewEntryButton");
            SearchResultGrid.Columns[0].HeaderText = CULabelling.getString("ArtNrLabel");
            SearchResultGrid.Columns[1].HeaderText = CULabelling.getString("ProductLabel");
            SearchResultGrid.Columns[2].HeaderText = CULabelling.getString("PriceLabel");

            //ViewPart4
            ViewPart4IntroLabel.InnerText = "Wählen Sie einen Personentyp aus und starten Sie die Zuteilung";
            CategoryContactLabel.InnerText = "Type";
            ViewPart4BackButton.Text = "zurück";
            GenerateButton.Text = "zuteilen";

            //DeleteLabels
            DeleteTitleLabel.InnerText = CULabelling.getString("DeleteLabel");
            DeleteTextLabel.InnerHtml = CULabelling.getString("DeleteQuestionMessage");
            DeleteDeleteButton.Text = CULabelling.getString("DeleteButton");
            DeleteCancelButton.Text = CULabelling.getString("CancelButton");
            DeleteCloseImageButton.AlternateText = CULabelling.getString("CloseButton");

        }

        /// <summary>
        /// Fill dropdowns with possible values
        /// </summary>
        private void fillFields()
        {
            // This local Categories object hides the field of the same name. It loads the list
            // that feeds the radio buttons, with CatTopicID as the value and Topic as the text.
            Categories products = new Categories();
            products.Load();

            // Clearing before the bind stops items from piling up on repeated calls, since
            // AppendDataBoundItems keeps existing items. Afterwards "-1" (new category) is put
            // first and selected. Every call therefore resets the selection to "-1".
            CategoriesRadioButtonList.Items.Clear();
            CategoriesRadioButtonList.AppendDataBoundItems = true;
            CategoriesRadioButtonList.DataSource = products.ProductSearchCategoryList;
            CategoriesRadioButtonList.DataValueField = "CatTopicID";
            CategoriesRadioButtonList.DataTextField = "Topic";
            CategoriesRadioButtonList.DataBind();
            CategoriesRadioButtonList.Items.Insert(0, new ListItem("neue Kategorie erstellen", "-1"));
            CategoriesRadioButtonList.SelectedValue = "-1";
            CategoriesRadioButtonList.SelectedItem.Attributes.Add("class", "NewEntryRow");

            // The type values written to NL_CATEGORIES_TOPICS in GenerateButton_Click: "-1" none,
            // "1" persons only, "0" companies only, "4" both. GenerateButton_Click does nothing
            // while "-1" is selected.
            CategoryContactDropDown.Items.Clear();
            CategoryContactDropDown.AppendDataBoundItems = true;
            CategoryContactDropDown.Items.Insert(0, new ListItem("-", "-1"));
            CategoryContactDropDown.SelectedIndex = -1;
            CategoryContactDropDown.Items.Insert(1, new ListItem("nur Personen", "1"));
            CategoryContactDropDown.Items.Insert(2, new ListItem("nur Firmen", "0"));
            CategoryContactDropDown.Items.Insert(3, new ListItem("Firmen und Personen", "4"));

        }


        /// <summary>
        /// Toggles only the contact type dropdown. It is hidden while the delete panel or the
        /// product search is open, and shown again when those close.
        /// </summary>
        private void ShowDropDowns(bool show)
        {
            CategoryContactDropDown.Visible = show;
        }
        /// <summary>
        /// Change the css of the tabs
        /// </summary>
        protected void MultiView_ActiveViewChanged(object sender, EventArgs e)
        {
            // Enables the tab links up to the active step and disables the ones after it, so the
            // user can only jump back. The active tab gets the "activetab" class and all others
            // "passivetab".
            switch (MultiView.ActiveViewIndex)
            {
                case 1:// view 2
                    ViewPart1LinkButton.Enabled = true;
                    ViewTab1.Attributes["class"] = "passivetab";
                    ViewPart2LinkButton.Enabled = true;
                    ViewTab2.Attributes["class"] = "activetab";
                    ViewPart3LinkButton.Enabled = false;
                    ViewTab3.Attributes["class"] = "passivetab";
                    ViewPart4LinkButton.Enabled = false;
                    ViewTab4.Attributes["class"] = "passivetab";
                    // Only an existing category has a name to show. For "-1", the intro asking for
                    // search criteria is used instead.
                    if (CategoriesRadioButtonList.SelectedValue != "-1")
                    {
                        ViewPart2IntroLabel.InnerHtml = ViewPart2IntroUpdate;
                        ViewPart2CategoriesLabel.InnerText = CategoriesLabel + CategoriesRadioButtonList.SelectedItem.Text;
                    }
                    else
                    {
                        ViewPart2IntroLabel.InnerHtml = ViewPart2IntroNew;
                    }
                    break;
                case 2: //view 3
                    ViewPart1LinkButton.Enabled = true;
                    ViewTab1.Attributes["class"] = "passivetab";
                    ViewPart2LinkButton.Enabled = true;
                    ViewTab2.Attributes["class"] = "passivetab";
                    ViewPart3LinkButton.Enabled = true;
                    ViewTab3.Attributes["class"] = "activetab";
                    ViewPart4LinkButton.Enabled = false;
                    ViewTab4.Attributes["class"] = "passivetab";
                    if (CategoriesRadioButtonList.SelectedValue != "-1")
                    {
                        ViewPart3IntroLabel.InnerHtml = ViewPart3IntroUpdate;
                        ViewPart3CategoriesLabel.InnerText = CategoriesLabel + CategoriesRadioButtonList.SelectedItem.Text;
                    }
                    else
                    {
                        ViewPart3IntroLabel.InnerHtml = ViewPart3IntroNew;
                    }
                    break;
                case 3: //view 4
                    ViewPart1LinkButton.Enabled = true;
                    ViewTab1.Attributes["class"] = "passivetab";
                    ViewPart2LinkButton.Enabled = true;
                    ViewTab2.Attributes["class"] = "passivetab";
                    ViewPart3LinkButton.Enabled = true;
                    ViewTab3.Attributes["class"] = "passivetab";
                    ViewPart4LinkButton.Enabled = true;
                    ViewTab4.Attributes["class"] = "activetab";
                    // Step 4 keeps its fixed intro and only adds the category name when an
                    // existing one is selected.
                    if (CategoriesRadioButtonList.SelectedValue != "-1")
                    {
                        ViewPart4CategoriesLabel.InnerText = CategoriesLabel + CategoriesRadioButtonList.SelectedItem.Text;
                    }
                    break;
                // Index 0, and any other index, restores the first tab and blanks the category
                // name labels of steps 2 to 4.
                default: //view 1
                    ViewPart1LinkButton.Enabled = true;
                    ViewTab1.Attributes["class"] = "activetab";
                    ViewPart2LinkButton.Enabled = false;
                    ViewTab2.Attributes["class"] = "passivetab";
                    ViewPart3LinkButton.Enabled = false;
                    ViewTab3.Attributes["class"] = "passivetab";
                    ViewPart4LinkButton.Enabled = false;
                    ViewTab4.Attributes["class"] = "passivetab";
                    ViewPart2CategoriesLabel.InnerText = "";
                    ViewPart3CategoriesLabel.InnerText = "";
                    ViewPart4CategoriesLabel.InnerText = "";
                    break;
            }
        }

        //link buttons
        protected void ViewPart1LinkButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 0;
            // Rebuilding the list resets the selection to the new-category entry.
            fillFields();
        }
        protected void ViewPart2LinkButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 1;
        }
        protected void ViewPart3LinkButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 2;
        }
        protected void ViewPart4LinkButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 3;
        }

        //Next buttons
        protected void ViewPart1NextButton_Click(object sender, EventArgs e)
        {
            // For an existing category, getSearchID maps the selected value to its order id. The
            // id is stored in ViewState so that later postbacks rebuild the same order, and the
            // delete button is shown only when the id is non-zero.
            MultiView.ActiveViewIndex = 1;
            if (CategoriesRadioButtonList.SelectedValue != "-1")
            {
                int id = SelectionCategories.getSearchID(CategoriesRadioButtonList.SelectedValue);
                this.ViewState["orderid"] = id;
                this.Order = new Shop.Order(id);
                ProductGridInit();
                if (id != 0)
                {
                    DeleteButton.Visible = true;
                }
                else
                {
                    DeleteButton.Visible = false;
                }
            }
            else
            {
                // For a new category, dropping "orderid" makes ProductGridInit bind the empty
                // order. It also makes SaveOrder and AddProduct create a new order later.
                this.ViewState.Remove("orderid");
                ProductGridInit();
                DeleteButton.Visible = false;
            }
        }
        protected void ViewPart2NextButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 2;
            // Finds nothing while no "orderid" is stored, for example for a new category before
            // any product was added. In that case the grids keep their earlier content.
            SearchContacts();
        }

        //Back buttons
        protected void ViewPart2BackButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 0;
            fillFields();
        }

        protected void DeleteButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 1;
            // Shows the confirmation panel with the selected category's name. The actual delete
            // happens in DeleteDeleteButton_Click.
            DeleteCategoryLabel.InnerText = CategoriesRadioButtonList.SelectedItem.Text;
            DeletePanel.Visible = true;
            this.ShowDropDowns(false);
        }

        protected void ViewPart3NextButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 3;
            // Marks "no new category created". NewCategories replaces the mark with the new id
            // only when it saves a topic.
            this.ViewState.Add("CatTopicID", "0");
            if (CategoriesRadioButtonList.SelectedValue != "-1")
            {
                UpdateCategories();
                
            }
            else
            {
                NewCategories();
            }
            // Captured before fillFields, because rebuilding the list resets the selection to
            // "-1".
            string currentvalue = CategoriesRadioButtonList.SelectedValue;
           
            CategoriesTextBox.Text = "";
            fillFields();
            // Selects the new category in the rebuilt list so that step 4 works on it. For
            // example, a new id "57" becomes the selected value. If the name was empty or already
            // taken, the mark stays "0".
            if(this.ViewState["CatTopicID"].ToString() != "0")
            {
                CategoriesRadioButtonList.SelectedValue = this.ViewState["CatTopicID"].ToString();
                
            }

            // The value captured before fillFields rebuilt the list is restored only when no new
            // category was created. Rebuilding the list resets
            // the selection to "-1", which is why it has to be restored at all.
            if (this.ViewState["CatTopicID"].ToString() == "0")
                CategoriesRadioButtonList.SelectedValue = currentvalue;
        }

        protected void ViewPart3BackButton_Click(object sender, EventArgs e)
        {
            // Clears the typed category name when going back to step 2.
            MultiView.ActiveViewIndex = 1;
            CategoriesTextBox.Text = "";

        }

        /// <summary>
        /// Checks for contacts
        /// </summary>
        protected void SearchContacts()
        {
            // Builds two semicolon-separated id lists from the stored order. Products with Status
            // 1 go to ProductIDs and all others to ArticleIDs. Example: IDs 5 (status 1), 8
            // (status 3) and 9 (status 1) give ProductIDs "5;9" and ArticleIDs "8". The grids are
            // bound to the result. Paging calls this method again to rebind.
            string ProductIDs = "";
            string ArticleIDs = "";

            if (this.ViewState["orderid"] != null)
            {
                this.Order = new Renmenex.Shop.Order(int.Parse(this.ViewState["orderid"].ToString()));
                foreach (Renmenex.Shop.Product prod in Order.OrderProducts)
                {
                    if (prod.Status == 1)
                    {
                        if (ProductIDs != "")
                        {
                            ProductIDs += ";";
                        }
                        ProductIDs += prod.ID.ToString();
                    }
                    else
                    {
                        if (ArticleIDs != "")
                        {
                            ArticleIDs += ";";
                        }
                        ArticleIDs += prod.ID.ToString();
                    }
                }

                this.DSSearch = this.Contact.ProductContact(ArticleIDs, ProductIDs);
                changeGrid(DSSearch);
                // For an existing category, its name is prefilled into the name box with the label
                // in front.
                if (CategoriesRadioButtonList.SelectedValue != "-1")
                    CategoriesTextBox.Text = CategoriesLabel + CategoriesRadioButtonList.SelectedItem.Text;
            }
        }
        /// <summary>
        /// opslaan
        /// </summary>
        protected void GenerateButton_Click(object sender, EventArgs e)
        {
            // Needs a type other than "-1" and an existing category. After step 3, a new category
            // is already selected by its id. The type is written first, then
            // SearchTopic.SetCategories runs the assignment for that category.
            if (CategoryContactDropDown.SelectedValue != "-1" && CategoriesRadioButtonList.SelectedValue != "-1")
            {
                // Both values are passed through Convert.ToInt32 before being joined into the
                // statement, so only numbers reach the SQL text.
                DB.Execute("UPDATE NL_CATEGORIES_TOPICS SET type = " + Convert.ToInt32(CategoryContactDropDown.SelectedValue) + " WHERE (categories_topics_id = " + Convert.ToInt32(CategoriesRadioButtonList.SelectedValue) + ")");

                searchTopic = new SearchTopic(Convert.ToInt32(this.CategoriesRadioButtonList.SelectedValue));
                searchTopic.SetCategories();
            }
        }

        protected void ViewPart4BackButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 2;
        }
       
        /// <summary>
        /// Runs the same contact search as SearchContacts, but with both id lists empty.
        /// </summary>
        protected DataSet getSearchDataSet()
        {
            string ProductIDs = "";
            string ArticleIDs = "";

            return this.Contact.ProductContact(ArticleIDs, ProductIDs);
        }
        /// <summary>
        /// wissel de gridview
        /// </summary>
        private void changeGrid(DataSet DSSearch)
        {
            // Shows the row count of the first table. Then exactly one grid is bound and shown,
            // chosen by the hidden contact type, and its data key is contact_id.
            SearchMessageLabel.Text = CULabelling.getString("SearchCountLabel") + " " + Convert.ToString(DSSearch.Tables[0].Rows.Count);
            if (txbContactType.Text == "1")
            {
                PeopleGrid.Visible = true;
                PeopleGrid.DataKeyNames = new string[] { "contact_id" };
                PeopleGrid.DataSource = DSSearch;
                PeopleGrid.DataBind();
                CompaniesGrid.Visible = false;
            }
            else
            {
                CompaniesGrid.Visible = true;
                CompaniesGrid.DataKeyNames = new string[] { "contact_id" };
                CompaniesGrid.DataSource = DSSearch;
                CompaniesGrid.DataBind();
                PeopleGrid.Visible = false;
            }
        }
        /// <summary>
        /// paging for peoplegrid
        /// </summary>
        protected void PeopleGrid_PageIndexChanging(Object sender, GridViewPageEventArgs e)
        {
            // Paging rebinds with the result of a fresh SearchContacts call for the stored
            // order.
            PeopleGrid.PageIndex = e.NewPageIndex;
            // Rebinds with the result of a fresh search, because the DataSet is not kept between
            // postbacks.
            SearchContacts();
        }
        /// <summary>
        /// paging for contactgrid
        /// </summary>
        protected void CompaniesGrid_PageIndexChanging(Object sender, GridViewPageEventArgs e)
        {
            // Same as the people grid: sets the page, then searches again to rebind.
            CompaniesGrid.PageIndex = e.NewPageIndex;
            SearchContacts();
        }
        /// <summary>
        /// For the pager row, puts a "page" text label in front of the page links inside the
        /// pager's first cell.
        /// </summary>
        protected void CompaniesGrid_RowDataBound(Object sender, GridViewRowEventArgs e)
        {
            // set header info
            if (e.Row.RowType == DataControlRowType.Pager)
            {
                Label LibPage = new Label();
                LibPage.Text = CULabelling.getString("PageLabel");
                LibPage.CssClass = "GridPagerText";
                e.Row.Controls[0].Controls.AddAt(0, LibPage);

            }
        }
            
        /// <summary>
        /// Creates a topic only when the name is not empty and no topic with that name exists yet;
        /// the comparison doubles quotes in the name. The new topics_id is max+1, or "1" when the
        /// table is empty, because the null max turns into "". Example: max 41 gives "42". After
        /// NL_SaveTopic, the matching categories_topics_id is read and linked to the order from
        /// SaveOrder.
        /// </summary>
        protected void NewCategories()
        {
            if (CategoriesTextBox.Text != "")
            {//geen lege velden
                if (DB.GetScalar("SELECT COUNT(topics_id) AS test FROM NL_TOPICS WHERE (topics = N'" +
                        CategoriesTextBox.Text.Replace("'", "''") + "')").ToString() == "0")
                {//is de naam nog niet gebruikt?
                    //create topic en categoriestopic
                    SqlParameter[] param = new SqlParameter[6];
                    string topic_id = DB.GetScalar("SELECT max(topics_id)+1 AS test FROM NL_TOPICS").ToString();
                    if (topic_id == "")
                    {
                        topic_id = "1";
                    }
                    param[0] = new SqlParameter("@categories_id", SqlDbType.Int);
                    // The topic is stored under category 102 with status 1 and parent 0, in the
                    // current mask language.
                    param[0].Value = "102"; 
                    param[1] = new SqlParameter("@topics_id", SqlDbType.Int);
                    param[1].Value = topic_id;
                    param[2] = new SqlParameter("@name", SqlDbType.VarChar, 50);
                    param[2].Value = CategoriesTextBox.Text;
                    param[3] = new SqlParameter("@status", SqlDbType.Int);
                    param[3].Value = "1";
                    param[4] = new SqlParameter("@fk_language_id", SqlDbType.Int);
                    param[4].Value = MaskLanguage.ToString();
                    param[5] = new SqlParameter("@parent_topics_id", SqlDbType.Int);
                    param[5].Value = "0";

                    DB.ExecuteNonQuerySP("NL_SaveTopic", param);
                    string[] ids = new string[1];
                    ids[0] = DB.GetScalar("SELECT categories_topics_id FROM NL_CATEGORIES_TOPICS WHERE fk_topics_id = " +
                                    topic_id).ToString();

                    // SaveOrder reuses the order that already holds products added in step 2, or
                    // creates an empty one when none was stored.
                    SelectionCategories.setSearchID(ids[0], SaveOrder()); //set the orderid to the new searchid
                    this.ViewState["CatTopicID"] = ids[0];
                }
            }
            // Runs in every case, so the type dropdown is visible again for step 4.
            ShowDropDowns(true);
        }

        /// <summary>
        /// For an existing category, loads the order linked to it and calls DeleteProduct on each
        /// of its products.
        /// </summary>
        protected void UpdateCategories()
        {
            if (CategoriesRadioButtonList.SelectedValue != "-1")
            {
                int id = SelectionCategories.getSearchID(CategoriesRadioButtonList.SelectedValue);
                Shop.Order ord = new Shop.Order(id);
                foreach (OrderProduct prod in ord.OrderProducts)
                {
                    prod.DeleteProduct();
                }
            }
        }

        /// <summary>
        /// Closes the confirmation panel and returns to step 2 without deleting anything.
        /// </summary>
        protected void DeleteCancelButton_Click(object sender, EventArgs e)
        {
            DeletePanel.Visible = false;
            this.ShowDropDowns(true);
            MultiView.ActiveViewIndex = 1;
        }

        protected void DeleteDeleteButton_Click(object sender, EventArgs e)
        {
            if (CategoriesRadioButtonList.SelectedValue != "-1")//check again
            {
                // Clears the contact list of the selected category, after checking again that a
                // real category is selected.
                SelectionCategories.ClearTopicContactList(CategoriesRadioButtonList.SelectedItem.Value);

            }
            // Reloads the same URL as a new request, so the wizard starts again at step 1 with a
            // rebuilt category list.
            Response.Redirect(Request.Url.AbsoluteUri);
        }

        #endregion

        #region Product Grid

        /// <summary>
        /// Rebinds the product grid from the stored order. Without "orderid", it binds whatever
        /// Order holds, which is the empty order from Page_Load unless a handler replaced it. The
        /// ID data key is what RowDeleting reads.
        /// </summary>
        private void ProductGridInit()
        {
            if (this.ViewState["orderid"] != null)
            {
                this.Order = new Renmenex.Shop.Order(int.Parse(this.ViewState["orderid"].ToString()));
            }
            ProductGrid.DataSource = this.Order.OrderProducts;
            ProductGrid.DataKeyNames = new string[] { "ID" };
            ProductGrid.DataBind();
        }

        protected void ProductGrid_RowDeleting(object sender, GridViewDeleteEventArgs e)
        {
            // Needs "orderid" in ViewState, because the grid only shows products of a stored
            // order. The row's ID key is passed to RemoveProduct, then the grid is rebound.
            this.Order = new Renmenex.Shop.Order(int.Parse(this.ViewState["orderid"].ToString()));
            Order.RemoveProduct(ProductGrid.DataKeys[e.RowIndex].Value.ToString());
            ProductGridInit();
        }

        #endregion

        #region new entry (search product)

        /// <summary>
        /// Opens the product search: hides the new-entry link, shows the order and search panels,
        /// and turns on the category filter list. The type dropdown stays hidden until the search
        /// is cancelled or a category is saved.
        /// </summary>
        protected void NewImageButton_Click(object sender, ImageClickEventArgs e)
        {
            this.ViewState.Add("OrderID", "0");

            NewOrder.Visible = false;
            OrderPanel.Visible = true;
            OrderProductPanel.Visible = true;
            this.SearchCategoryOverview.EnableSearch = true;
            this.SearchCategoryOverview.InitCategoryList();
            ProductSearchPanel.Visible = true;
            this.ShowDropDowns(false);
        }

        protected void ProductSearchButton_Click(object sender, EventArgs e)
        {
            // A new search always starts sorted by product number, ascending.
            SearchProduct("productNr", "asc");
        }

        protected void ProductCancelButton_Click(object sender, EventArgs e)
        {
            ProductSearchPanel.Visible = false;
            NewOrder.Visible = true;
            this.ShowDropDowns(true);
        }

        #endregion

        #region search result (special price product)

        /// <summary>
        /// Searches by article number, special-offer flag, manufacturer, selected categories, title
        /// and language, using the given sort. The results are bound with the product ID as data
        /// key, which SelectedIndexChanging uses to add a product.
        /// </summary>
        private void SearchProduct(string sorting, string direction)
        {
            SearchCategoryOverview.InitCategoryList();
            

            Shop.Products products = new Shop.Products();
            products.Sorting = sorting;
            products.SortDirection = direction;
            products.Search(ArtNrSearchTextBox.Text, PromotionsSearchCheckBox.Checked,
                ManufacturerSearchDropDownList.SelectedValue,
                SearchCategoryOverview.SelectedCatIDs, TitleSearchTextBox.Text,this.MaskLanguage);

            SearchResultGrid.DataSource = products;
            SearchResultGrid.DataKeyNames = new string[] { "ID" };
            SearchResultGrid.DataBind();

            SearchResultGridDiv.Visible = true;
        }

        protected void SearchResultGrid_Sorting(object sender, GridViewSortEventArgs e)
        {
            // The sort expression has the form "index field direction", for example "0 productNr
            // Ascending". The column's expression is flipped to "0 productNr Descending" so that
            // the next click reverses it, and the search runs with "Desc". A field name containing
            // a space would break the split.
            int i = Convert.ToInt32(e.SortExpression.Split(' ')[0]);
            string sorting = e.SortExpression.Split(' ')[1];
            string sortDir = e.SortExpression.Split(' ')[2];
            if (sortDir == "Ascending")
            {
                SearchResultGrid.Columns[i].SortExpression = e.SortExpression.Replace("Ascending", "Descending");
                SearchProduct(sorting, "Desc");
            }
            else
            {
                SearchResultGrid.Columns[i].SortExpression = e.SortExpression.Replace("Descending", "Ascending");
                SearchProduct(sorting, "Asc");
            }
        }

        /// <summary>
        /// Without a stored order, creates a new one with ContactID -1, PaymentID -1 and status
        /// 100; otherwise it reloads the stored one. Either way the order is saved and its id
        /// returned. The caller decides whether to store that id.
        /// </summary>
        protected string SaveOrder()
        {
            if (this.ViewState["orderid"] == null)
            {
                this.Order.ContactID = -1;
                this.Order.CreateNewOrder();
                this.Order.ContactID = -1;
                this.Order.PaymentID = -1;
                this.Order.Status = 100;
            }
            else
            {
                this.Order = new Shop.Order(int.Parse(this.ViewState["orderid"].ToString()));
            }
            this.Order.SaveOrder();

            return Order.OrderID.ToString();
        }

        private void AddProduct(int prodId, int status)
        {
            //status 1 = no special price status
            //status 3 = special price
            if (this.ViewState["orderid"] == null)
            {
                // The first product added creates the order and stores its id. Later products are
                // added to that same order.
                this.ViewState.Add("orderid", SaveOrder());
            }
            else
            {
                this.Order = new Shop.Order(int.Parse(this.ViewState["orderid"].ToString()));
            }

            // Check if product already exists.
            bool exists = false;

            // Compares ProductID against the new product id. An already present product is not
            // added again; for example, adding product 12 twice leaves one line and only rebinds
            // the grid.
            for (int i = 0; i < this.Order.OrderProducts.Count; i++)
            {
                if (this.Order.OrderProducts[i].ProductID == prodId)
                {
                    exists = true;
                }
            }
            if (!exists)
            {
                // Always adds quantity 1, with the status chosen by the caller.
                this.Order.AddProduct(prodId, 1, "", status);
            }

            ProductGridInit();
        }

        protected void SearchResultGrid_SelectedIndexChanging(object sender, GridViewSelectEventArgs e)
        {
            // Selecting a row adds that row's product, read from the ID data key, with status 3.
            SearchResultGrid.SelectedIndex = e.NewSelectedIndex;
            AddProduct(int.Parse(SearchResultGrid.SelectedValue.ToString()), 3);
        }

        protected void SearchResultGrid_RowCommand(object sender, GridViewCommandEventArgs e)
        {
            //add product to product list
            if (e.CommandName == "SelectNo")
            {
                // "SelectNo" rows add their product with status 1. The id comes from the
                // CommandArgument that SearchResultGrid_RowDataBound sets.
                AddProduct(int.Parse(e.CommandArgument.ToString()), 1);
            }
        }

        protected void SearchResultGrid_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            // Pass the product id to the button of the row
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                // The grid is bound to a Products collection, so each DataItem is a Shop.Product.
                // Its ID becomes the argument of the row's "SelectNotProduct" button for the
                // "SelectNo" command.
                ImageButton ibt = (ImageButton)e.Row.FindControl("SelectNotProduct");//column name
                Shop.Product prod = (Shop.Product)e.Row.DataItem;
                ibt.CommandArgument = prod.ID.ToString();
            }
        }

        #endregion
    }
}
