/*
 * Code-behind for an article editing control that loads, edits, saves, deletes and searches shop
 * products, with three popups for category assignment, product search and delete confirmation. On
 * the first request, Page_Load fills the drop-downs and labels and, when prod_id is in the query
 * string, loads that product; on every request it rebuilds the image links and document list. The
 * hidden ArtID field and the CurrentLanguage text box carry the edited product and its text
 * language across postbacks, and SaveProduct, LoadProduct and ClearProduct read and write the form
 * through them. Opening a popup hides the main drop-downs through ActivateDropDowns(false), and
 * each close handler turns them back on.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;
namespace Renmenex.Shop.Admin.UI
{
    public class controls_ArticleAdmin : System.Web.UI.UserControl
    {
        /// <summary>
        /// Public and never assigned here, so the hosting page must set it before Load; Page_Load
        /// reads label texts from it at once.
        /// </summary>
        public Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// A new, empty instance on every request; it is loaded from obj_id only on the first
        /// request, which is also the only time InitDropDownLists reads its Languages.
        /// </summary>
        Renmenex.ContentUpdate.Obj ShopObj = new Renmenex.ContentUpdate.Obj();

        protected ValidationSummary FieldValidationSummary;
        /// <summary>
        /// Holds the ID of the product in the form; an empty value means the form holds a product
        /// that has not been saved yet.
        /// </summary>
        protected HtmlInputHidden ArtID;
        protected Label SearchMessage;
        protected Literal ArticleDataLabel;
        protected Label ArtNrLabel;
        protected TextBox ArtNrTextBox;
        protected ImageButton ArtNrSearchButton;
        protected RequiredFieldValidator ArtNrFieldValidator;
        protected Label NewLabel;
        protected CheckBox NewCheckBox;
        protected Label PriceLabel;
        protected TextBox PriceTextBox;
        protected RequiredFieldValidator PriceFieldValidator;
        protected Label SpecialOfferLabel;
        protected CheckBox PromotionCheckBox;
        protected Label SpecialOfferPriceLabel;
        protected TextBox PromotionPriceTextBox;
        protected Label ManufacturerLabel;
        protected DropDownList ManufacturerDropDownList;
        protected Label RetailCodeLabel;
        protected DropDownList RetailCodeDropDownList;
        protected Label QuantityLabel;
        protected DropDownList QuantityDropDownList;
        protected Label MwStLabel;
        protected DropDownList MwStDropDownList;
        protected Label StatusLabel;
        protected DropDownList StatusDropDownList;
        protected HtmlGenericControl CategoryLabel;
        protected BulletedList CategoriesList;
        protected HtmlGenericControl PlaceholderLabel;
        protected LinkButton AddCategoriesLinkButton;
        protected HtmlGenericControl DocumentLabel;
        protected HtmlGenericControl DocumentList;
        protected PlaceHolder ImagePlaceholder;
        protected Literal ArticleDescriptionLabel;
        protected Label LanguageLabel;
        protected DropDownList LanguageDropDownList;
        protected Label TitleLabel;
        protected TextBox TitleTextBox;
        protected ImageButton TitleSearchButton;
        protected RequiredFieldValidator TitleFieldValidator;
        protected Label Description1Label;
        protected TextBox Description1TextBox;
        protected Label Description2Label;
        protected TextBox Description2TextBox;
        protected Label Text1Label;
        protected TextBox Text1TextBox;
        protected Label Text2Label;
        protected TextBox Text2TextBox;
        protected Button SaveButton;
        protected Button CancelButton;
        protected Button DeleteButton;
        protected Button SearchButton;
        protected Button NewButton;
        /// <summary>
        /// Language ID that the texts in the form belong to. After a language change it still holds
        /// the previous ID until SaveProduct has stored the texts under it.
        /// </summary>
        protected TextBox CurrentLanguage;
        protected HtmlGenericControl CategoriesPopUp;
        protected Literal CategoriesPopupTitleLiteral;
        protected ImageButton CategoriesClose;
        protected controls_CategoryOverview CatC;
        protected Button CloseCategoriesButton;
        protected HtmlGenericControl SearchPopUp;
        protected Literal SearchTitleLiteral;
        protected ImageButton SearchClose;
        protected Label ArtNrSearchLabel;
        protected TextBox ArtNrSearchTextBox;
        protected Label ManufacturerSearchLabel;
        protected DropDownList ManufacturerSearchDropDownList;
        protected Label TitleSearchLabel;
        protected TextBox TitleSearchTextBox;
        protected Label PromotionsSearchLabel;
        protected HtmlInputCheckBox PromotionsSearchCheckBox;
        protected controls_CategoryOverview SCatO;
        protected HtmlGenericControl SearchResultGridDiv;
        protected GridView SearchResultGrid;
        protected Button SearchDialogButton;
        protected Button CancelSearchDialogButton;
        protected HtmlGenericControl DeletePopUp;
        protected Literal DeleteLiteral;
        protected ImageButton DeleteClose;
        protected Literal DeleteMessage;
        protected Button DeleteOKButton;
        protected Button DeleteCancelButton;

        protected void Page_Load(object sender, EventArgs e)
        {
            // These three texts are set on every request, while Labelling() runs only on the first
            // one and relies on view state to keep the rest.
            ArticleDataLabel.Text = CULabelling.getString("ArticleDataLabel");
            ArticleDescriptionLabel.Text = CULabelling.getString("ArticleDescriptionLabel");
            AddCategoriesLinkButton.Text = CULabelling.getString("AddCategoriesButton");
            if (!IsPostBack)
            {
                if (Request.QueryString["obj_id"] != null && Request.QueryString["obj_id"] != "")
                {
                    this.ViewState.Add("obj_id", Request.QueryString["obj_id"]);
                    // Loads ShopObj before InitDropDownLists, which builds the language list from
                    // ShopObj.Languages.
                    ShopObj.Load(Convert.ToInt32(Request.QueryString["obj_id"]));
                }

                // Lists must be filled before LoadProduct, because setting SelectedValue to a
                // value that is not among the items throws ArgumentOutOfRangeException.
                InitDropDownLists();
                // Records the initially selected language, which is the first entry unless another
                // is chosen, as the language of the form texts.
                CurrentLanguage.Text = LanguageDropDownList.SelectedValue;
                Labelling();
                if (Request.QueryString["prod_id"] != null)
                {
                    LoadProduct(Request.QueryString["prod_id"]);
                }
                // An empty ShopFileList setting hides the document area; InitPicsAndDocs checks
                // the same setting before it builds the list.
                if (Utility.GetSettingValue("ShopFileList") == "")
                {
                    DocumentLabel.Visible = false;
                    DocumentList.Visible = false;
                }

            }
            // Runs on postbacks too, because controls added at run time to ImagePlaceholder are
            // not persisted and must be created again on each request.
            if (Request.QueryString["prod_id"] != null)
            {
                Product prod = new Product();
                prod.ID = int.Parse(Request.QueryString["prod_id"]);
                prod.Load();
                if (prod != null)
                {
                    InitPicsAndDocs(prod);
                }
            }
        }

        /// <summary>
        /// Fills all captions, buttons, validator messages and popup titles from CULabelling keys.
        /// The price, promotion and title validators use the field captions as error messages, so
        /// the validation summary lists field names under the header text.
        /// </summary>
        private void Labelling()
        {
            ArtNrLabel.Text = CULabelling.getString("ArtNrLabel");
            CategoryLabel.InnerText = CULabelling.getString("CategoryLabel");
            NewLabel.Text = CULabelling.getString("NewLabel");
            PriceLabel.Text = CULabelling.getString("PriceLabel");
            SpecialOfferLabel.Text = CULabelling.getString("SpecialOfferLabel");
            SpecialOfferPriceLabel.Text = CULabelling.getString("SpecialOfferPriceLabel");
            RetailCodeLabel.Text = CULabelling.getString("RetailCodeLabel");
            QuantityLabel.Text = CULabelling.getString("QuantityLabel");
            MwStLabel.Text = CULabelling.getString("MwStLabel");
            StatusLabel.Text = CULabelling.getString("StatusLabel");
            LanguageLabel.Text = CULabelling.getString("LanguageLabel");
            TitleLabel.Text = CULabelling.getString("TitleLabel");
            // The two description captions and the two text captions share one key each and are
            // told apart by the appended " 1" or " 2".
            Description1Label.Text = CULabelling.getString("DescriptionLabel") + " 1";
            Description2Label.Text = CULabelling.getString("DescriptionLabel") + " 2";
            Text1Label.Text = CULabelling.getString("TextLabel") + " 1";
            Text2Label.Text = CULabelling.getString("TextLabel") + " 2";
            ManufacturerLabel.Text = CULabelling.getString("ManufacturerLabel");
            ManufacturerSearchLabel.Text = CULabelling.getString("ManufacturerLabel");
            ArtNrSearchLabel.Text = CULabelling.getString("ArtNrLabel");
            PromotionsSearchLabel.Text = CULabelling.getString("SpecialOfferLabel");
            TitleSearchLabel.Text = CULabelling.getString("TitleLabel");

            // Column indexes 0 to 2 assume the grid markup defines at least three columns, in the
            // order article number, product name, price.
            SearchResultGrid.Columns[0].HeaderText = CULabelling.getString("ArtNrLabel");
            SearchResultGrid.Columns[1].HeaderText = CULabelling.getString("ProductNameLabel");
            SearchResultGrid.Columns[2].HeaderText = CULabelling.getString("PriceLabel");

            SearchTitleLiteral.Text = CULabelling.getString("SearchProductLabel");
            CategoriesPopupTitleLiteral.Text = CULabelling.getString("CategoriesLabel");
            SearchButton.Text = CULabelling.getString("SearchButton");
            SaveButton.Text = CULabelling.getString("SaveButton");
            CancelButton.Text = CULabelling.getString("CancelButton");
            DeleteButton.Text = CULabelling.getString("DeleteButton");
            SearchDialogButton.Text = CULabelling.getString("SearchButton");
            CancelSearchDialogButton.Text = CULabelling.getString("CancelButton");
            CloseCategoriesButton.Text = CULabelling.getString("OKButton");
            NewButton.Text = CULabelling.getString("NewButton");
            DocumentLabel.InnerText = CULabelling.getString("DocumentsLabel");
            FieldValidationSummary.HeaderText = CULabelling.getString("HeaderErrorMessage");
            TitleFieldValidator.ErrorMessage = CULabelling.getString("TitleLabel");
            ArtNrFieldValidator.ErrorMessage = CULabelling.getString("ArtNrLabel");
            PriceFieldValidator.ErrorMessage = CULabelling.getString("PriceLabel");
            DeleteOKButton.Text = CULabelling.getString("OKButton");
            DeleteCancelButton.Text = CULabelling.getString("CancelButton");
            DeleteLiteral.Text = CULabelling.getString("DeleteLabel");
            DeleteMessage.Text = CULabelling.getString("DeleteQuestionMessage");
        }

        /// <summary>
        /// Binds retail codes, tax codes, manufacturers and quantity units from their collections,
        /// adds the fixed status entries and lists the languages. Every bound list except status
        /// starts with an empty item, so an empty selected value means none chosen.
        /// </summary>
        private void InitDropDownLists()
        {
            //Retail Codes
            RetailCodes rCs = new RetailCodes();
            // AppendDataBoundItems keeps the empty item added first when DataBind appends the
            // loaded rows.
            rCs.Load();
            RetailCodeDropDownList.Items.Clear();
            RetailCodeDropDownList.AppendDataBoundItems = true;
            RetailCodeDropDownList.Items.Add(new ListItem("", ""));
            RetailCodeDropDownList.DataSource = rCs;
            RetailCodeDropDownList.DataTextField = "Retail_code";
            RetailCodeDropDownList.DataValueField = "ID";
            RetailCodeDropDownList.DataBind();

            //TaxCodes
            TaxCodes tCs = new TaxCodes();
            tCs.Load();
            MwStDropDownList.Items.Clear();
            MwStDropDownList.AppendDataBoundItems = true;
            MwStDropDownList.Items.Add(new ListItem("", ""));
            MwStDropDownList.DataSource = tCs;
            MwStDropDownList.DataTextField = "TaxRate";
            MwStDropDownList.DataValueField = "ID";
            MwStDropDownList.DataBind();

            //Status
            StatusDropDownList.Items.Clear();
            // SaveProduct stores the selected value (1, 5 or 0) into Product.Status, and
            // LoadProduct selects it back from Status.ToString().
            StatusDropDownList.Items.Add(new ListItem(CULabelling.getString("ActiveLabel"), "1"));
            StatusDropDownList.Items.Add(new ListItem(CULabelling.getString("NotAvailableLabel"), "5"));
            StatusDropDownList.Items.Add(new ListItem(CULabelling.getString("DeactivatedLabel"), "0"));

            //Manufacturer
            ManufacturerDropDownList.Items.Clear();
            Manufacturers man = new Manufacturers();
            man.Load();
            ManufacturerDropDownList.AppendDataBoundItems = true;
            ManufacturerDropDownList.Items.Add(new ListItem("", ""));
            ManufacturerDropDownList.DataSource = man;
            ManufacturerDropDownList.DataTextField = "Manufacturername";
            ManufacturerDropDownList.DataValueField = "ID";
            ManufacturerDropDownList.DataBind();

            //Manufacturer search
            ManufacturerSearchDropDownList.AppendDataBoundItems = true;
            ManufacturerSearchDropDownList.Items.Add(new ListItem("", ""));
            ManufacturerSearchDropDownList.DataSource = man;
            ManufacturerSearchDropDownList.DataTextField = "Manufacturername";
            ManufacturerSearchDropDownList.DataValueField = "ID";
            ManufacturerSearchDropDownList.DataBind();

            //Languages
            LanguageDropDownList.Items.Clear();
            foreach (Language l in ShopObj.Languages)
            {
                LanguageDropDownList.Items.Add(new ListItem(l.Name, l.Id.ToString()));
            }

            InitQuantityunitDropDown();

        }

        private void InitQuantityunitDropDown() //refresh when language changed
        {
            //QuantityUnit
            QuantityUnits qU = new QuantityUnits();
            // Falls back to the default language when no language is selected, for example when
            // the language list has no items.
            if (LanguageDropDownList.SelectedValue != "")
            {
                qU.LanguageID = Convert.ToInt32(LanguageDropDownList.SelectedValue);
            }
            else
            {
                qU.LanguageID = UtilCommon.GetDefaultLanguage();
            }
            qU.Load();
            QuantityDropDownList.Items.Clear();
            QuantityDropDownList.AppendDataBoundItems = true;
            QuantityDropDownList.Items.Add(new ListItem("", ""));
            QuantityDropDownList.DataSource = qU;
            QuantityDropDownList.DataTextField = "QuantityUnitName";
            QuantityDropDownList.DataValueField = "ID";
            QuantityDropDownList.DataBind();

        }

        /// <summary>
        /// Loads the product with the given ID in the language now selected and copies it into the
        /// form. Numeric codes of zero or below select the empty first item of their list. The
        /// title box takes Description1 and the two description boxes take Description2 and
        /// Description3; SaveProduct writes them back in the same shifted order.
        /// </summary>
        private void LoadProduct(string id)
        {
            // The form language is switched to the selected language here, so the next save writes
            // the texts under that language.
            CurrentLanguage.Text = LanguageDropDownList.SelectedValue;
            Product prod = new Product();
            // Convert.ToInt32 needs a numeric language ID, so the language list must have a
            // selected item.
            prod.LanguageID = Convert.ToInt32(CurrentLanguage.Text);
            prod.ID = Convert.ToInt32(id);
            prod.Load();
            ArtID.Value = prod.ID.ToString();
            ArtNrTextBox.Text = prod.Nr;
            NewCheckBox.Checked = prod.New;
            PriceTextBox.Text = prod.Price.ToString();
            PromotionCheckBox.Checked = prod.Promotion;
            PromotionPriceTextBox.Text = prod.PromotionPrice.ToString();
            if (prod.RetailCode > 0)
            {
                RetailCodeDropDownList.SelectedValue = prod.RetailCode.ToString();
            }
            else
            {
                RetailCodeDropDownList.SelectedValue = "";
            }

            if (prod.QuantityUnit > 0)
            {
                QuantityDropDownList.SelectedValue = prod.QuantityUnit.ToString();
            }
            else
            {
                QuantityDropDownList.SelectedValue = "";
            }

            if (prod.TaxCode > 0)
            {
                MwStDropDownList.SelectedValue = prod.TaxCode.ToString();
            }
            else
            {
                MwStDropDownList.SelectedValue = "";
            }

            if (prod.Manufacturer > 0)
            {
                ManufacturerDropDownList.SelectedValue = prod.Manufacturer.ToString();
            }
            else
            {
                ManufacturerDropDownList.SelectedValue = "";
            }
            // Status has no empty item, so the stored value must be one of 1, 5 or 0, or setting
            // SelectedValue throws.
            StatusDropDownList.SelectedValue = prod.Status.ToString();
            TitleTextBox.Text = prod.Description1;
            Description1TextBox.Text = prod.Description2;
            Description2TextBox.Text = prod.Description3;
            Text1TextBox.Text = prod.Text1;
            Text2TextBox.Text = prod.Text2;
            if (prod.Categories != null)
            {
                CategoriesList.DataSource = prod.Categories;
                CategoriesList.DataTextField = "Name";
                CategoriesList.DataBind();
            }
            // LoadProduct only switches the category placeholder on; ClearProduct hides it again.
            if (CategoriesList.Items.Count > 0)
            {
                PlaceholderLabel.Visible = true;
            }
        }

        /// <summary>
        /// Builds the product's image links and document list when their settings are not empty.
        /// Both collections are read with indexes 1 through Count, as the loop bounds show. Each
        /// entry becomes a JavaScript link carrying the item's Id and the selected language ID.
        /// </summary>
        private void InitPicsAndDocs(Product p)
        {
            if (Utility.GetSettingValue("ShopImageList") != "")
            {
                // Becomes true when at least one image has no file name; only then is the extra
                // link for creating an image left out.
                bool bilder = false;
                Images imgs = p.Images;
                for (int i = 1; i <= imgs.Count; i++)
                {
                    HyperLink picLink = new HyperLink();
                    System.Web.UI.WebControls.Image img = new System.Web.UI.WebControls.Image();
                    img.ID = "prodImg" + i;
                    if (imgs[i].FileName == "")
                    {
                        img.ImageUrl = "~/tool/images/keinbild.jpg";
                        bilder = true;
                    }
                    else
                    {
                        // Images with a file get a 90 by 70 preview, and ProcessedSrc is read
                        // after these settings are made.
                        imgs[i].Width = 90;
                        imgs[i].Height = 70;
                        imgs[i].Preview = true;
                        img.ImageUrl = imgs[i].ProcessedSrc;
                    }
                    picLink.Controls.Add(img);
                    // The link is added to the placeholder before ClientID is read, so the ID in
                    // the script call is the one the image gets inside this control's naming
                    // container.
                    this.ImagePlaceholder.Controls.Add(picLink);
                    picLink.NavigateUrl = "javascript:productImageWindow(" + imgs[i].Id + ", " + this.LanguageDropDownList.SelectedValue + ", " + imgs[i].WebId + ", '" + img.ClientID + "')";
                }
                // When every image has a file, or there are none, one more placeholder link is
                // added that opens the window for creating a new image for p.ID.
                if (!bilder)
                {
                    HyperLink picLink = new HyperLink();
                    picLink.ImageUrl = "~/tool/images/keinbild.jpg";
                    this.ImagePlaceholder.Controls.Add(picLink);
                    picLink.NavigateUrl = "javascript:CreateProductImageWindow(" + p.ID + ", '" + picLink.ClientID + "')";
                }
            }


            #region Files
            // Documents
            if (Utility.GetSettingValue("ShopFileList") != "")
            {
                Files docs = p.Files;
                // Plays the same part for documents as bilder does for images: an entry without a
                // file name stands in for the new-document link.
                bool nofile = false;
                string htmlString = "";
                for (int i = 1; i <= docs.Count; i++)
                {
                    if (docs[i].FileName == "")
                    {
                        nofile = true;
                        // Entries without a file show the NewFileLabel text; the ids file1, file2
                        // and so on match the index i passed to productFileWindow.
                        htmlString += "<li><a href=\"javascript:productFileWindow(" + docs[i].Id + ", " + this.LanguageDropDownList.SelectedValue + ", 'file" + i + "' )\" id=\"file" + i + "\">" + CULabelling.getString("NewFileLabel") + "</a></li>";
                    }
                    else
                    {
                        // File names are HTML-encoded because the list is written to InnerHtml as
                        // raw markup.
                        htmlString += "<li><a href=\"javascript:productFileWindow(" + docs[i].Id + ", " + this.LanguageDropDownList.SelectedValue + ", 'file" + i + "' )\" id=\"file" + i + "\">" + HttpUtility.HtmlEncode(docs[i].FileName) + "</a></li>";

                    }
                }
                if (!nofile)
                {
                    htmlString += "<li id=\"NewDocumentLink\"><a href=\"javascript:CreateProductFileWindow(" + p.ID + ", 'NewDocumentLink')\" id=\"NewDocumentLink\">" + this.CULabelling.getString("NewFileLabel") + "</a></li>";
                }
                this.DocumentList.InnerHtml = htmlString;
            }
            #endregion

        }
        /// <summary>
        /// Shows or hides the six main drop-downs together; with Visible false they are not
        /// rendered at all, and their selections are kept in view state.
        /// </summary>
        private void ActivateDropDowns(bool activate)
        {
            RetailCodeDropDownList.Visible = activate;
            QuantityDropDownList.Visible = activate;
            MwStDropDownList.Visible = activate;
            StatusDropDownList.Visible = activate;
            LanguageDropDownList.Visible = activate;
            ManufacturerDropDownList.Visible = activate;
        }

        private Product SaveProduct()
        {
            Product p = new Product();
            ProductDescription pDesc = new ProductDescription();
            // CurrentLanguage, not the drop-down, decides the language. After a language change it
            // still holds the old ID, so edited texts are stored under the language they were
            // typed in.
            if (CurrentLanguage.Text != "")
            {
                p.LanguageID = Convert.ToInt32(CurrentLanguage.Text);
            }
            else
            {
                p.LanguageID = Convert.ToInt32(LanguageDropDownList.SelectedValue);
            }
            if (ArtID.Value != "")
            {
                p.ID = Convert.ToInt32(ArtID.Value);
                p.Load();
            }
            p.Nr = ArtNrTextBox.Text;
            p.New = NewCheckBox.Checked;
            p.Price = Convert.ToDouble(PriceTextBox.Text);
            p.Promotion = PromotionCheckBox.Checked;
            if (PromotionPriceTextBox.Text != "")
            {
                p.PromotionPrice = Convert.ToDouble(PromotionPriceTextBox.Text);
            }

            if (RetailCodeDropDownList.SelectedValue != "")
            {
                p.RetailCode = Convert.ToInt32(RetailCodeDropDownList.SelectedValue);
            }
            if (QuantityDropDownList.SelectedValue != "")
            {
                p.QuantityUnit = Convert.ToInt32(QuantityDropDownList.SelectedValue);
            }
            if (MwStDropDownList.SelectedValue != "")
            {
                p.TaxCode = Convert.ToInt32(MwStDropDownList.SelectedValue);
            }
            if (StatusDropDownList.SelectedValue != "")
            {
                p.Status = Convert.ToInt32(StatusDropDownList.SelectedValue);
            }

            pDesc.LanguageID = p.LanguageID;
            pDesc.Description1 = TitleTextBox.Text;
            pDesc.Description2 = Description1TextBox.Text;
            pDesc.Description3 = Description2TextBox.Text;
            pDesc.Text1 = Text1TextBox.Text;
            pDesc.Text2 = Text2TextBox.Text;
            if (ManufacturerDropDownList.SelectedValue != "")
            {
                p.Manufacturer = Convert.ToInt32(ManufacturerDropDownList.SelectedValue);
            }

            p.ProductDescriptions.Add(pDesc);
            p.Save();
            // A product saved for the first time gets its new ID written back here, so later saves
            // and category changes apply to the same record.
            ArtID.Value = p.ID.ToString();
            // Only after the save does the form language follow the drop-down, ready for
            // LoadProduct in the new language.
            CurrentLanguage.Text = LanguageDropDownList.SelectedValue;

            return p;
        }

        /// <summary>
        /// Resets all edit fields to the state of a new product; clearing ArtID makes the next save
        /// create a new record.
        /// </summary>
        private void ClearProduct()
        {
            ArtID.Value = "";
            ArtNrTextBox.Text = "";
            NewCheckBox.Checked = false;
            PriceTextBox.Text = "";
            PromotionCheckBox.Checked = false;
            PromotionPriceTextBox.Text = "";
            RetailCodeDropDownList.SelectedValue = "";
            QuantityDropDownList.SelectedValue = "";
            MwStDropDownList.SelectedValue = "";
            // Status has no empty item, so the first entry is selected instead of an empty value.
            StatusDropDownList.SelectedIndex = 0;
            TitleTextBox.Text = "";
            Description1TextBox.Text = "";
            Description2TextBox.Text = "";
            Text1TextBox.Text = "";
            Text2TextBox.Text = "";
            PlaceholderLabel.Visible = false;
            CategoriesList.Items.Clear();
            ManufacturerDropDownList.SelectedValue = "";
        }

        protected void SaveButton_Click(object sender, EventArgs e)
        {
            SaveProduct();
        }

        protected void CancelButton_Click(object sender, EventArgs e)
        {
            ClearProduct();
        }

        /// <summary>
        /// Only opens the confirmation popup; the delete happens in DeleteOKButton_Click.
        /// </summary>
        protected void DeleteButton_Click(object sender, EventArgs e)
        {
            DeletePopUp.Visible = true;
            ActivateDropDowns(false);
        }

        /// <summary>
        /// Clears old results before showing the search popup and prepares the category tree for
        /// selecting search criteria.
        /// </summary>
        protected void SearchButton_Click(object sender, EventArgs e)
        {
            SearchPopUp.Visible = true;
            SearchResultGrid.DataSource = null;
            SearchResultGrid.DataBind();
            ActivateDropDowns(false);
            SCatO.EnableSearch = true;
            SCatO.InitCategoryList();
        }

        /// <summary>
        /// Saves first so a new product has an ID before the category popup is set up with
        /// ProductID and LanguageID.
        /// </summary>
        protected void AddCategoriesLinkButton_Click(object sender, EventArgs e)
        {
            Product p = SaveProduct();
            CategoriesPopUp.Visible = true;
            CatC.AddCatToProduct = true;
            CatC.ProductID = p.ID;
            CatC.LanguageID = p.LanguageID;
            CatC.InitCategoryList();
            ActivateDropDowns(false);
        }

        /// <summary>
        /// Shared handler for several close controls, told apart by the sender's ID. Both
        /// ImageButton and Button derive from WebControl, so the cast works for either kind of
        /// sender. A sender with any other ID only gets the drop-downs shown again.
        /// </summary>
        protected void ClosePopup_Click(object sender, EventArgs e)
        {
            WebControl cAddPopup = (WebControl)sender;
            if (cAddPopup.ID == "CategoriesClose" ||
                cAddPopup.ID == "CloseCategoriesButton")
            {
                CategoriesPopUp.Visible = false;
            }
            if (cAddPopup.ID == "SearchClose")
            {
                // The search close button goes through CancelSearchDialog, which also resets the
                // search fields.
                CancelSearchDialog();
            }
            ActivateDropDowns(true);
        }

        /// <summary>
        /// Searches are first sorted by productNr in ascending order; later sorting goes through
        /// SearchResultGrid_Sorting.
        /// </summary>
        protected void SearchDialogButton_Click(object sender, EventArgs e)
        {
            SearchProduct("productNr", "asc");
            SCatO.EnableSearch = true;
            SCatO.InitCategoryList();
        }

        /// <summary>
        /// Runs the search with the criteria of the search popup and binds the results, keyed by ID
        /// so that SelectedValue gives the product ID.
        /// </summary>
        private void SearchProduct(string sorting, string direction)
        {
            int l = 0;
            Products prods = new Products();
            prods.Sorting = sorting;
            prods.SortDirection = direction;
            try
            {
                // If reading the content language throws, l stays 0 and the search runs with
                // language 0.
                l = Renmenex.ContentUpdate.Identity.ContentLanguageId;
            }
            catch { }
            prods.Search(ArtNrSearchTextBox.Text, PromotionsSearchCheckBox.Checked, ManufacturerSearchDropDownList.SelectedValue, SCatO.SelectedCatIDs, TitleSearchTextBox.Text, l);
            SearchResultGrid.DataSource = prods;
            SearchResultGrid.DataKeyNames = new string[] { "ID" };
            SearchResultGrid.DataBind();
            SearchResultGridDiv.Visible = true;
        }

        private void CancelSearchDialog()
        {
            SearchPopUp.Visible = false;
            SearchResultGridDiv.Visible = false;
            ArtNrSearchTextBox.Text = "";
            PromotionsSearchCheckBox.Checked = false;
            // An empty array resets the category selection of the search tree.
            SCatO.SelectedCatIDs = new string[] { };
            ActivateDropDowns(true);
            // When the page was opened for a product, its stored data are loaded into the form
            // again, replacing unsaved edits.
            if (Request.QueryString["prod_id"] != null)
            {
                LoadProduct(Request.QueryString["prod_id"]);
            }
        }

        protected void CancelSearchDialogButton_Click(object sender, EventArgs e)
        {
            CancelSearchDialog();
        }

        /// <summary>
        /// Opens the chosen product by redirecting to the same page with obj_id kept and prod_id
        /// set, for example ?obj_id=3&amp;prod_id=42. The new request then loads the product in
        /// Page_Load's first-request branch.
        /// </summary>
        protected void SearchResultGrid_SelectedIndexChanged(object sender, EventArgs e)
        {
            string id = SearchResultGrid.SelectedValue.ToString();
            // The true argument ends the current response, so no code after the redirect runs for
            // this request.
            Response.Redirect(Request.Url.AbsolutePath + "?obj_id=" + Request.QueryString["obj_id"] + "&prod_id=" + id, true);
        }

        /// <summary>
        /// The order matters: SaveProduct stores the texts under the old language and moves
        /// CurrentLanguage on, InitQuantityunitDropDown loads the units for the new language, and
        /// LoadProduct then fills the form in that language.
        /// </summary>
        protected void LanguageDropDownList_SelectedIndexChanged(object sender, EventArgs e)
        {
            SaveProduct();
            InitQuantityunitDropDown();
            LoadProduct(ArtID.Value);
        }

        /// <summary>
        /// SortExpression holds three space-separated parts, index, database column and direction.
        /// For "0 productNr Ascending", column 0 gets "0 productNr Descending" and the search runs
        /// with "Desc", so each click on a header reverses the order.
        /// </summary>
        protected void SearchResultGrid_Sorting(object sender, GridViewSortEventArgs e)
        {
            int i = Convert.ToInt32(e.SortExpression.Split(' ')[0]);
            string sortingDatabaseColumn = e.SortExpression.Split(' ')[1];
            string sortDirection = e.SortExpression.Split(' ')[2];
            if (sortDirection == "Ascending")
            {
                SearchResultGrid.Columns[i].SortExpression = e.SortExpression.Replace("Ascending", "Descending");
                SearchProduct(sortingDatabaseColumn, "Desc");
            }
            else
            {
                SearchResultGrid.Columns[i].SortExpression = e.SortExpression.Replace("Descending", "Ascending");
                SearchProduct(sortingDatabaseColumn, "Asc");
            }
        }

        protected void CloseDeletePopup_Click(object sender, ImageClickEventArgs e)
        {
            DeletePopUp.Visible = false;
            ActivateDropDowns(true);
        }

        /// <summary>
        /// Deletes only when the form holds a saved product; the popup is closed and the drop-downs
        /// shown again in either case.
        /// </summary>
        protected void DeleteOKButton_Click(object sender, EventArgs e)
        {
            if (ArtID.Value != "")
            {
                Product p = new Product();
                p.ID = Convert.ToInt32(this.ArtID.Value);
                p.Load();
                p.Delete();
                ClearProduct();
            }
            DeletePopUp.Visible = false;
            ActivateDropDowns(true);
        }

        protected void DeleteCancelButton_Click(object sender, EventArgs e)
        {
            DeletePopUp.Visible = false;
            ActivateDropDowns(true);
        }

        /// <summary>
        /// Replaces the product's categories with the ones checked in the category popup. ArtID
        /// must hold a number, which AddCategoriesLinkButton_Click ensures by saving before the
        /// popup opens.
        /// </summary>
        protected void OKPopup_Click(object sender, EventArgs e)
        {
            Product prod = new Product();
            prod.ID = Convert.ToInt32(this.ArtID.Value);
            prod.Load();
            prod.RemoveCategories();

            for (int i = 0; i < CatC.SelectedCatIDs.Length; i++)
            {
                int id = 0;
                // IDs that fail to parse stay 0 and are skipped by the check below.
                int.TryParse(CatC.SelectedCatIDs[i], out id);
                if (id > 0)
                {
                    prod.AddCategory(id);
                }
            }
            // Reloads the product so the bulleted category list shows the new assignment.
            this.LoadProduct(this.ArtID.Value);
            CategoriesPopUp.Visible = false;
            ActivateDropDowns(true);
        }

        /// <summary>
        /// Looks up products by the article number typed in the edit form, in the selected
        /// language. No hit shows a message, exactly one hit is loaded into the form, and several
        /// hits open the search popup with the number copied into its search box.
        /// </summary>
        protected void ArtNrSearchButton_Click(object sender, ImageClickEventArgs e)
        {
            Products prods = new Products();
            prods.Search(ArtNrTextBox.Text, false, "", new string[0],"", int.Parse(LanguageDropDownList.SelectedValue));
            if (prods.Count == 0)
            {
                SearchMessage.Text = "Kein Datensatz für das Suchkriterum gefunden";
            }
            if (prods.Count == 1) //direkt zum Datensatz
            {
                ClearProduct();
                LoadProduct(prods[0].ID.ToString());
            }
            if (prods.Count > 1) //Popup mit Ergebnisliste
            {
                ArtNrSearchTextBox.Text = ArtNrTextBox.Text;
                SearchResultGrid.DataSource = prods;
                SearchResultGrid.DataKeyNames = new string[] { "ID" };
                SearchResultGrid.DataBind();
                SearchResultGridDiv.Visible = true;
                SearchPopUp.Visible = true;
                ActivateDropDowns(false);
                SCatO.EnableSearch = true;
                SCatO.InitCategoryList();
            }

        }

        /// <summary>
        /// Works like the article number lookup but searches by the title typed in the edit form
        /// and copies the title into the popup's title search box when there are several hits.
        /// </summary>
        protected void TitleSearchButton_Click(object sender, ImageClickEventArgs e)
        {
            Products prods = new Products();
            prods.Search("", false, "", new string[0],TitleTextBox.Text, int.Parse(LanguageDropDownList.SelectedValue));
            if (prods.Count == 0)
            {
                SearchMessage.Text = "Kein Datensatz für das Suchkriterum gefunden";
            }
            if (prods.Count == 1) //direkt zum Datensatz
            {
                ClearProduct();
                LoadProduct(prods[0].ID.ToString());
            }
            if (prods.Count > 1) //Popup mit Ergebnisliste
            {
                TitleSearchTextBox.Text = TitleTextBox.Text;
                SearchResultGrid.DataSource = prods;
                SearchResultGrid.DataKeyNames = new string[] { "ID" };
                SearchResultGrid.DataBind();
                SearchResultGridDiv.Visible = true;
                SearchPopUp.Visible = true;
                ActivateDropDowns(false);
                SCatO.EnableSearch = true;
                SCatO.InitCategoryList();
            }

        }
    }
}
