/*
 * Builds and edits a shop order for the contact named in the query string. Products are found
 * through a search panel and added to the order, and quantities and the serial, licence and
 * comment fields of each line are edited in a grid. The order is then saved with billing data
 * copied from the contact and, optionally, a separate shipping address and payment details. The
 * current order ID travels between postbacks in view state, where "0" means a new order not yet
 * created and a missing entry shows the new-order view; a host page can seed it through
 * OrderIDValue. Page_Load, when the Products setting is "1", prepares labels, the contact and, on
 * first load, the lookup lists. Event handlers then save data and toggle panels, and
 * Page_PreRender finally sets panel visibility from view state and rebinds the product grid.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using Renmenex.ContentUpdate;
using Renmenex.Shop;
using Renmenex.MultiText;
using Renmenex.Contact;
using Renmenex.Labelling;
using Product = Renmenex.Shop.Product;

public partial class OrderProductsEditor : System.Web.UI.UserControl
{
    /// <summary>
    /// Order is replaced at several points: Page_Load creates it if null, and Page_PreRender always
    /// recreates it before rebinding. The handlers set its OrderID from view state before they use
    /// it.
    /// </summary>
    Order Order;
    /// <summary>
    /// Loaded in Page_Load from the ContactID query-string value. It supplies the billing address,
    /// the default shipping address and the order's contact ID.
    /// </summary>
    Customer Contact;
    /// <summary>
    /// Only SaveOrder uses this, to turn the contact's country code into a country name for the
    /// billing address.
    /// </summary>
    Country     Country;

    /// <summary>
    /// Built in Page_Load from MaskLanguage; every label text in this control is looked up through
    /// its getString keys.
    /// </summary>
    public Renmenex.Labelling.Labelling CULabelling;

    // ------------------------------------------------------------------------
    // Page Load and Pre Render
    // ------------------------------------------------------------------------

    public string       OrderIDValue;
    /// <summary>
    /// Set from outside the control. It is converted to an integer for the salutation list, the
    /// country list and the billing country name, and passed as a string to the payment list.
    /// </summary>
    public string       LanguageIDValue;
    /// <summary>
    /// Handlers that switch to the shipping mask during this request set this flag, and
    /// Page_PreRender checks it so that its default of showing the product panel does not undo the
    /// switch. As a field it starts out false on each request.
    /// </summary>
    protected bool FlagFixProductPanel = false;

    /// <summary>
    /// Runs on every request, but does its setup only when the Products setting is "1". Otherwise
    /// the labels, the contact and the lists stay uninitialized, and the handlers that read Contact
    /// or CULabelling depend on this setup.
    /// </summary>
    protected void Page_Load(object sender, EventArgs e)
    {
        String orderMgmt = Renmenex.ContentUpdate.Utility.GetSettingValue("Products");

        if (orderMgmt == "1")
        {
            // Init language object
            MaskLanguage = 0;
            // Any failure while reading the UI language is swallowed, which leaves MaskLanguage at
            // 0 for the labels and the product search.
            try
            {
                MaskLanguage = Identity.UILanguageId;
            }
            catch
            {

            }
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

            // Contact data
            Contact = new Customer();
            // Creates the working Order used by the event handlers, which assign its OrderID from
            // view state before using it.
            if (Order == null) Order = new Order();
			Country = new Country();
            Contact.Load(Request.QueryString["ContactID"]);

            Language = Convert.ToInt32(Contact.LanguageID);

            // Labelling
            Labelling();

            // The lists are bound only on the first request. On postbacks their items and
            // selections come back from view state, and rebinding them here would reset the user's
            // choices.
            if (!IsPostBack)
            {
                InitLists();
            }
        }
    }

    /// <summary>
    /// Runs after all event handlers, so it sees any OrderID they stored and applies the final
    /// panel visibility.
    /// </summary>
    protected void Page_PreRender(object sender, EventArgs e)
    {
        // A host-provided OrderIDValue overwrites the view-state entry on each request where it is
        // set, which keeps that order open.
        if (OrderIDValue != null)
        {
            ViewState.Add("OrderID", OrderIDValue);
        }

        if (ViewState["OrderID"] != null)
        {
            // For "0" (a new order not yet created) neither branch runs, so the panels stay as the
            // handlers left them. Any other ID opens the order panel and, unless
            // FlagFixProductPanel was set during this request, switches back to the product panel.
            if (ViewState["OrderID"].ToString() != "0")
            {
                NewOrder.Visible = false;
                OrderPanel.Visible = true;
                if (!FlagFixProductPanel)
                {
                    OrderProductPanel.Visible = true;
                    OrderShippingPanel.Visible = false;
                }
            }
        }
        else
        {
            NewOrder.Visible = true;
            OrderPanel.Visible = false;
        }

        // The grid is bound from a new Order rather than from the instance the handlers changed;
        // BoundProductGrid sets its OrderID from view state.
        Order = new Order();
        BoundProductGrid();
    }

    // ------------------------------------------------------------------------
    // Preferences
    // ------------------------------------------------------------------------

    string  SerialLabelling;
    /// <summary>
    /// These label texts are cached by Labelling and read later by ProductGrid_RowDataBound and
    /// BoundProductGrid. Both run after Page_Load has filled them.
    /// </summary>
    string  LicenceLabelling;
    string  CommentLabelling;
    string  TotalLabelling;
    string  TotalInclTaxLabelling;

    /// <summary>
    /// UI language from Identity, or 0 if it could not be read; it drives the label texts and the
    /// language of the product search.
    /// </summary>
    protected int   MaskLanguage;
    /// <summary>
    /// The loaded contact's language ID as an integer.
    /// </summary>
    protected int   Language;

    /// <summary>
    /// Texts are assigned by fixed column index. ProductGrid therefore needs at least eight columns
    /// and SearchResultGrid at least three, in the order used here.
    /// </summary>
    private void Labelling ()
    {
        // General
        ProductGrid.Columns[0].HeaderText = CULabelling.getString("QuantityLabel");
        ProductGrid.Columns[1].HeaderText = "";
        ProductGrid.Columns[2].HeaderText = CULabelling.getString("ArtNrLabel");
        ProductGrid.Columns[3].HeaderText = CULabelling.getString("ProductLabel");
        SerialLabelling = CULabelling.getString("SerialLabel");
        LicenceLabelling = CULabelling.getString("LicenceLabel");
        CommentLabelling = CULabelling.getString("NoticeLabel");
        ProductGrid.Columns[4].HeaderText = CULabelling.getString("PriceLabel");
        ProductGrid.Columns[5].HeaderText = CULabelling.getString("TotalLabel");
        ProductGrid.Columns[6].HeaderText = CULabelling.getString("MwStLabel");
        ProductGrid.Columns[7].HeaderText = "";
        TotalLabelling = CULabelling.getString("TotalLabel");
        TotalInclTaxLabelling = CULabelling.getString("TotalInclTaxLabel");

        OrderSearchButton.Text      = CULabelling.getString("SearchProductLabel");
        OrderSaveButton.Text        = CULabelling.getString("OrderSaveButton");
        OrderCancelButton.Text      = CULabelling.getString("CancelButton");
        NewImageButton.AlternateText = CULabelling.getString("NewEntryButton");

        // Search Mask
        SearchTitleLabel.InnerText = CULabelling.getString("SearchProductLabel");
        SearchResultGrid.Columns[0].HeaderText = CULabelling.getString("ArtNrLabel");
        SearchResultGrid.Columns[1].HeaderText = CULabelling.getString("ProductLabel");
        SearchResultGrid.Columns[2].HeaderText = CULabelling.getString("PriceLabel");
        SearchButton.Text = CULabelling.getString("SearchButton");
        ArtNrSearchLabel.Text = CULabelling.getString("ArtNrLabel");
        ManufacturerSearchLabel.Text = CULabelling.getString("ManufacturerLabel");
        PromotionsSearchLabel.Text = CULabelling.getString("SpecialOfferLabel");
        SearchCancelButton.Text = CULabelling.getString("CancelButton");
        SearchCloseImageButton.AlternateText = CULabelling.getString("CloseButton");
        TitleSearchLabel.Text = CULabelling.getString("TitleLabel");        

        // Shipping Mask
        SalutationLabel.Text = CULabelling.getString("SalutationLabel");
        FirstNameLabel.Text = CULabelling.getString("FirstNameLabel");
        LastNameLabel.Text = CULabelling.getString("LastNameLabel");
        CompanyLabel.Text = CULabelling.getString("CompanyLabel");
        Address1Label.Text = CULabelling.getString("StreetLabel");
        Address2Label.Text = CULabelling.getString("AppendixLabel");
        ZIPCityLabel.Text = CULabelling.getString("PlzCityLabel");
        CountryLabel.Text = CULabelling.getString("CountryLabel");
        PhoneLabel.Text = CULabelling.getString("PhoneLabel");
        EMailLabel.Text = CULabelling.getString("EmailLabel");
        DeliveryDateLabel.Text = CULabelling.getString("ShippingDateLabel");
        SpecialLabel.Text = CULabelling.getString("AppendixLabel");
        CommentLabel.Text = CULabelling.getString("NoticeLabel");
        PaymentLabel.Text = CULabelling.getString("PaymentMethodLabel");
        ShippingSaveButton.Text = CULabelling.getString("SaveButton");
        ShippingCancelButton.Text = CULabelling.getString("CancelButton");

        CCardTitleLabel.InnerText = CULabelling.getString("CCardLabel");
        CCardCompanyLabel.Text = CULabelling.getString("CCardCompanyLabel");
        CCardNrLabel.Text = CULabelling.getString("CCardNrLabel");
        CCardExpiresLabel.Text = CULabelling.getString("CCardExpiresLabel");
        CCardOwnerLabel.Text = CULabelling.getString("CCardOwnerLabel");

        // Delete Mask
        DeleteTitleLabel.InnerText = CULabelling.getString("DeleteLabel");

        // The delete question is set through InnerHtml, so any markup inside the label text is
        // rendered as markup rather than shown as text.
        DeleteTextLabel.InnerHtml = CULabelling.getString("DeleteQuestionMessage");

        DeleteDeleteButton.Text = CULabelling.getString("DeleteButton");
        DeleteCancelButton.Text = CULabelling.getString("CancelButton");
        DeleteCloseImageButton.AlternateText = CULabelling.getString("CloseButton");
    }

    // ------------------------------------------------------------------------

    protected void InitLists()
    {
        // init salutation list
        Salutations salutations = new Salutations(false, Convert.ToInt32(LanguageIDValue));

        // Each list is cleared before binding because AppendDataBoundItems is true, which would
        // otherwise add the bound items after any items already present.
        SalutationRadioButtonList.Items.Clear();
        SalutationRadioButtonList.AppendDataBoundItems = true;
        SalutationRadioButtonList.DataSource = salutations;
        SalutationRadioButtonList.DataTextField = "SalutationSingular";
        SalutationRadioButtonList.DataValueField = "ID";
        SalutationRadioButtonList.DataBind();

        // init country list
        Countries countries = new Countries();
        countries.ShowAll = false;
        // Convert.ToInt32 turns a null LanguageIDValue into 0 and throws on a non-numeric one.
        countries.LanguageID = Convert.ToInt32(LanguageIDValue);
        countries.Load();

        CountryDropDown.Items.Clear();
        CountryDropDown.AppendDataBoundItems = true;
        CountryDropDown.DataSource = countries;
        CountryDropDown.DataTextField = "CountryName";
        CountryDropDown.DataValueField = "ID";
        CountryDropDown.DataBind();

        // init payment list
        Payments payments = new Payments();
        payments.ShowAll = false;
        // Unlike the other lists, the payment list receives the language ID as the unconverted
        // string.
        payments.LanguageID = LanguageIDValue;
        payments.Load();

        PaymentDropDown.Items.Clear();
        PaymentDropDown.AppendDataBoundItems = true;
        PaymentDropDown.DataSource = payments;
        PaymentDropDown.DataTextField = "PaymentName";
        PaymentDropDown.DataValueField = "ID";
        PaymentDropDown.DataBind();

        // init credit card companies list
        CCardCompanies ccardCompanies   = new CCardCompanies();
        ccardCompanies.ShowAll          = false;
        ccardCompanies.Load();

        CCardCompanyDropDown.Items.Clear();
        CCardCompanyDropDown.AppendDataBoundItems   = true;
        CCardCompanyDropDown.DataSource             = ccardCompanies;
        CCardCompanyDropDown.DataTextField          = "CCardCompanyName";
        CCardCompanyDropDown.DataValueField         = "ID";
        CCardCompanyDropDown.DataBind();

        // init manufacturers list
        Manufacturers manufacturers = new Manufacturers();
        manufacturers.Load();

        ManufacturerSearchDropDownList.Items.Clear();
        ManufacturerSearchDropDownList.AppendDataBoundItems = true;
        // AppendDataBoundItems keeps this empty first item, which lets a search run without a
        // manufacturer filter; its value "" is what SearchProduct then passes.
        ManufacturerSearchDropDownList.Items.Add(new ListItem("", ""));
        ManufacturerSearchDropDownList.DataSource = manufacturers;
        ManufacturerSearchDropDownList.DataTextField = "Manufacturername";
        ManufacturerSearchDropDownList.DataValueField = "ID";
        ManufacturerSearchDropDownList.DataBind();
    }

    // ------------------------------------------------------------------------

    private void ActivateDropDowns(bool activate)
    {
        // SearchProduct's dialog hides these drop-downs while the search panel is open, and
        // CancelSearchDialog shows them again.
        CountryDropDown.Visible = activate;
        PaymentDropDown.Visible = activate;
        CCardCompanyDropDown.Visible = activate;
    }

    /// <summary>
    /// Fills the order fields of the shipping mask (delivery date, special field, comment, payment
    /// and card details) from the order whose ID is in view state.
    /// </summary>
    private void FillOrderInfos()
    {
        Order.OrderID = Convert.ToInt32(ViewState["OrderID"]);

        DeliveryDateTextBox.Text    = Order.DeliveryDate;
        SpecialTextBox.Text         = Order.SpecialField1;
        CommentTextBox.Text         = Order.Comment;

        // The selection is cleared first because a DropDownList cannot render with two selected
        // items. FindByValue returns null when no item matches, so the order's payment ID must be
        // present in the list.
        PaymentDropDown.SelectedIndex = -1;
        PaymentDropDown.Items.FindByValue(Order.PaymentID.ToString()).Selected = true;

        // A Payment with only its ID set is used to ask whether this payment method needs card
        // details; the card fields stay hidden unless it does.
        Payment Payment             = new Payment();
        Payment.ID                  = Order.PaymentID;

        CCardPropertiesList.Visible = false;
        if (Payment.CCard)
        {
            CCardPropertiesList.Visible = true;
        }

        CCardCompanyDropDown.SelectedIndex = -1;
        // As with the payment list, the selection is cleared first, and the stored card company
        // must match an item value.
        CCardCompanyDropDown.Items.FindByValue(Order.CCardCompany).Selected = true;
        CCardExpiresTextbox.Text    = Order.CCardExpires;
        CCardNrTextBox.Text         = Order.CCardNr;
        CCardOwnerTextBox.Text      = Order.CCardOwner;
    }

    // ------------------------------------------------------------------------
    // Product Grid
    // ------------------------------------------------------------------------

    private void BoundProductGrid()
    {
        // Each binding starts from the OrderID in view state; Convert.ToInt32 turns a missing
        // entry into 0.
        Order.OrderID = Convert.ToInt32(ViewState["OrderID"]);

        // The footer text of the last column is raw markup that closes the grid's footer row and
        // opens a second one. That row holds a five-column cell with the tax-inclusive label, a
        // right-aligned total cell and an empty cell, then an open cell that the grid's own
        // closing tags end. This works only if the text is written into the page unencoded.
        ProductGrid.Columns[7].FooterText  = "</td></tr><tr class=\"GridFooter\"><td colspan=\"5\">";
        ProductGrid.Columns[7].FooterText += TotalInclTaxLabelling;
        ProductGrid.Columns[7].FooterText += "</td><td class=\"rightcol\">";
        // The format "#,###,##0.00" groups thousands and keeps two decimals: 1234.5 becomes
        // "1,234.50" and 0 becomes "0.00". The separators come from the current culture.
        ProductGrid.Columns[7].FooterText += Order.GrandTotalInclTax.ToString ("#,###,##0.00");
        ProductGrid.Columns[7].FooterText += "</td><td></td><td>";

        ProductGrid.DataSource		= Order.OrderProducts;
        // ProductGrid_RowDeleting reads this ID key to know which order line to delete.
        ProductGrid.DataKeyNames    = new string[] { "ID" };
        ProductGrid.DataBind();
    }

    /// <summary>
    /// Fills each data row from Order.OrderProducts by row index, so the grid's rows must match the
    /// list's order one to one. The footer row gets the total without tax.
    /// </summary>
    protected void ProductGrid_RowDataBound (Object sender, GridViewRowEventArgs e)
    {
        var rowIndex = e.Row.RowIndex;

        // Header and footer rows have a DataItemIndex of -1, so only bound data rows read from
        // OrderProducts here.
        if (e.Row.DataItemIndex > -1)
        {
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                TextBox         QuantityTextBox        = (TextBox)           e.Row.Cells[0].FindControl("QuantityTextBox");
                QuantityTextBox.Text                   = Order.OrderProducts[rowIndex].Quantity.ToString ();

                Literal         ProductNameLiteral     = (Literal)           e.Row.Cells[3].FindControl("ProductNameLiteral");
                // The line item is cast to Product to read Description1, which is shown as the
                // product name.
                ProductNameLiteral.Text			       = ((Product)Order.OrderProducts[rowIndex]).Description1;

                Label           ProductSerialLabel     = (Label)             e.Row.Cells[3].FindControl("ProductSerialLabel");
                ProductSerialLabel.Text                = SerialLabelling;
                TextBox         ProductSerialTextBox   = (TextBox)           e.Row.Cells[3].FindControl("ProductSerialTextBox");
                ProductSerialTextBox.Text              = Order.OrderProducts[rowIndex].Serial;

                Label           ProductLicenceLabel    = (Label)             e.Row.Cells[3].FindControl("ProductLicenceLabel");
                ProductLicenceLabel.Text               = LicenceLabelling;
                TextBox         ProductLicenceTextBox  = (TextBox)           e.Row.Cells[3].FindControl("ProductLicenceTextBox");
                ProductLicenceTextBox.Text             = Order.OrderProducts[rowIndex].Licence;

                Label           ProductCommentLabel    = (Label)             e.Row.Cells[3].FindControl("ProductCommentLabel");
                ProductCommentLabel.Text               = CommentLabelling;
                TextBox         ProductCommentTextBox  = (TextBox)           e.Row.Cells[3].FindControl("ProductCommentTextBox");
                ProductCommentTextBox.Text             = Order.OrderProducts[rowIndex].Comment;
            }
        }

        // Column 5 of the first footer row shows GrandTotal without tax, in the same format as the
        // tax-inclusive total injected through column 7's footer text.
        if (e.Row.RowType == DataControlRowType.Footer)
        {
            e.Row.Cells[0].Text                        = TotalLabelling;
            e.Row.Cells[5].CssClass                    = "rightcol";
            e.Row.Cells[5].Text                        = Order.GrandTotal.ToString ("#,###,##0.00");
        }
    }

    // ------------------------------------------------------------------------
    // Dropdown and Save Methods
    // ------------------------------------------------------------------------

    protected void PaymentDropDown_SelectedIndexChanged (object sender, EventArgs e)
    {
        // A Payment with only its ID set tells whether the newly chosen method needs card details;
        // if it does, the card fields are shown.
        Payment Payment                 = new Payment();
        Payment.ID                      = Convert.ToInt32 (PaymentDropDown.SelectedValue);

        if (Payment.CCard)
        {
            CCardPropertiesList.Visible = true;
        }

        // The selection is reset and then reapplied to the chosen value, the same pattern used
        // when filling the mask.
        PaymentDropDown.SelectedIndex   = -1;
        PaymentDropDown.Items.FindByValue(Payment.ID.ToString ()).Selected = true;

        BoundProductGrid();
        OrderProductPanel.Visible = false;
        // Setting this flag stops Page_PreRender from switching back to the product panel on this
        // postback, so the shipping mask stays open.
        FlagFixProductPanel = true;
        OrderShippingPanel.Visible = true;
    }

    // ------------------------------------------------------------------------

    protected void SaveProductProperties (int status)
    {
        // Copies the serial, licence and comment text of every grid row into the matching order
        // line, sets the line's status and saves it. Rows and OrderProducts are matched by index,
        // and Order.OrderID must already be set, as OrderSaveButton_Click does.
        for (int i = 0; i < Convert.ToInt32 (ProductGrid.Rows.Count); i++)
        {
            TextBox ProductSerialTextBox    = (TextBox) ProductGrid.Rows[i].Cells[3].FindControl ("ProductSerialTextBox");
            TextBox ProductLicenceTextBox   = (TextBox) ProductGrid.Rows[i].Cells[3].FindControl ("ProductLicenceTextBox");
            TextBox ProductCommentTextBox   = (TextBox) ProductGrid.Rows[i].Cells[3].FindControl ("ProductCommentTextBox");

            Order.OrderProducts[i].Serial   = ProductSerialTextBox.Text;
            Order.OrderProducts[i].Licence  = ProductLicenceTextBox.Text;
            Order.OrderProducts[i].Comment  = ProductCommentTextBox.Text;
            ((Product)Order.OrderProducts[i]).Status   = status;
            // Each line is saved on its own through UpdateProduct.
            Order.OrderProducts[i].UpdateProduct();
        }
    }

    // ------------------------------------------------------------------------
    // Save Order

    private void SaveOrder()
    {
        // The order is saved with status 1 before its billing address is filled. The billing
        // fields are copied from the loaded contact, not from the form.
        Order.Status                = 1;
        Order.SaveOrder();

        Order.BillingAddress.Salutation = Contact.SalutationID;
        Order.BillingAddress.FirstName  = Contact.FirstName;
        Order.BillingAddress.LastName   = Contact.SurName;
        Order.BillingAddress.Company    = Contact.Company;
        Order.BillingAddress.Address1   = Contact.Address1;
        Order.BillingAddress.Address2   = Contact.Address2;
        Order.BillingAddress.PostalCode = Contact.PostalCode;
        Order.BillingAddress.City       = Contact.City;
        Order.BillingAddress.EMail      = Contact.Email;
        Order.BillingAddress.Phone      = Contact.Phone;
        Order.BillingAddress.Fax        = Contact.Fax;
        Order.BillingAddress.CustomerNr = Contact.ContactID;

        // The contact's country code is used as a Country ID and loaded in LanguageIDValue's
        // language, so the billing address stores the country's name.
        Country.ID = Convert.ToInt32(Contact.CountryCode);
        Country.LanguageID = Convert.ToInt32(LanguageIDValue);
        Country.Load();

        Order.BillingAddress.Country        = Country.CountryName;

        // The display text of the chosen payment method goes into the billing address's
        // Association field.
        Order.BillingAddress.Association    = PaymentDropDown.SelectedItem.Text;
        Order.BillingAddress.Mobile         = Contact.Mobile;
        Order.BillingAddress.Save ();
    }

    // ------------------------------------------------------------------------
    // Save Shipping Address

    private void SaveShippingAddress()
    {
        // The order is saved first with the card details, delivery date, special field, payment
        // and comment from the mask, and the shipping address is saved after it. Registered and
        // DifferentAddress are always set to true.
        Order.OrderID               = Convert.ToInt32(ViewState["OrderID"]);

        Order.CCardCompany          = CCardCompanyDropDown.SelectedItem.Value;
        Order.CCardExpires          = CCardExpiresTextbox.Text;
        Order.CCardNr               = CCardNrTextBox.Text;
        Order.CCardOwner            = CCardOwnerTextBox.Text;

        Order.DeliveryDate          = DeliveryDateTextBox.Text;
        Order.Registered            = true;
        Order.SpecialField1         = SpecialTextBox.Text;
        Order.DifferentAddress      = true;

        // The payment, salutation, country and card company lists must each have a selected item
        // here; the payment ID is parsed from its item value.
        Order.PaymentID             = Convert.ToInt32(PaymentDropDown.SelectedItem.Value);
        Order.Comment               = CommentTextBox.Text;

        Order.SaveOrder();

        Order.ShippingAddress.Salutation = SalutationRadioButtonList.SelectedItem.Value;
        Order.ShippingAddress.FirstName = FirstNameTextBox.Text;
        Order.ShippingAddress.LastName = LastNameTextBox.Text;
        Order.ShippingAddress.Company = CompanyTextBox.Text;
        Order.ShippingAddress.Address1 = Address1TextBox.Text;
        Order.ShippingAddress.Address2 = Address2TextBox.Text;
        Order.ShippingAddress.PostalCode = ZIPTextBox.Text;
        Order.ShippingAddress.City = CityTextBox.Text;
        Order.ShippingAddress.EMail = EMailTextBox.Text;
        Order.ShippingAddress.Phone = PhoneTextBox.Text;
        // The shipping country stores the drop-down's value, the country ID, whereas SaveOrder
        // stores a country name for billing. FillShippingAddress selects the country by this
        // value.
        Order.ShippingAddress.Country = CountryDropDown.SelectedItem.Value;
        // Fax and customer number are cleared on every save of the shipping address.
        Order.ShippingAddress.Fax = "";
        Order.ShippingAddress.CustomerNr = "";

        Order.ShippingAddress.Save ();
    }

    // ------------------------------------------------------------------------
    // Operations

    protected void ProductGrid_RowEditing(Object sender, GridViewEditEventArgs e)
    {
        // The grid's Edit command applies the typed quantity to that line; it does not open an
        // edit row. Empty text, text that Convert.ToInt16 rejects (such as "abc", or "40000"
        // beyond the Int16 range) and 0 all become 1. A negative number such as "-2" leaves the
        // line unchanged, because SetQuantity runs only for positive values.
        int Quantity = 1;
        TextBox txtQuantity = (TextBox)ProductGrid.Rows[e.NewEditIndex].Cells[0].FindControl("QuantityTextBox");
        Order.OrderID = Convert.ToInt32(ViewState["OrderID"]);

        if (txtQuantity.Text != "")
        {
            try
            {
                Quantity = Convert.ToInt16(txtQuantity.Text);
            }
            catch
            {
                Quantity = 1;
            }
        }

        if (Quantity == 0)
        {
            Quantity = 1;
        }

        if (Quantity > 0)
        {
            Order.OrderProducts[e.NewEditIndex].SetQuantity(Quantity);
        }

        // Rebinds the grid so it reflects the new quantity.
        BoundProductGrid();
    }

    // ------------------------------------------------------------------------

    protected void FillShippingBillingAddress()
    {
        // Reloads the contact by its ContactID before prefilling the shipping mask. The contact's
        // salutation ID and country code must match items in their lists.
        Contact.Load(Contact.ContactID);

        SalutationRadioButtonList.SelectedIndex                 = -1;
        SalutationRadioButtonList.Items.FindByValue(Contact.SalutationID).Selected = true;

        FirstNameTextBox.Text                                   = Contact.FirstName;
        LastNameTextBox.Text                                    = Contact.SurName;
        Address1TextBox.Text                                    = Contact.Address1;
        Address2TextBox.Text                                    = Contact.Address2;
        ZIPTextBox.Text                                         = Contact.PostalCode;
        CityTextBox.Text                                        = Contact.City;

        CountryDropDown.SelectedIndex                           = -1;
        CountryDropDown.Items.FindByValue(Contact.CountryCode).Selected = true;
        PhoneTextBox.Text                                       = Contact.Phone;
        EMailTextBox.Text                                       = Contact.Email;
    }

    // ------------------------------------------------------------------------

    protected void FillShippingAddress()
    {
        // Order.OrderID is set from view state before ShippingAddress is read.
        Order.OrderID = Convert.ToInt32 (ViewState["OrderID"]);

        // A null salutation marks a shipping address that has not been stored yet, and in that
        // case the contact's address is used instead.
        if (Order.ShippingAddress.Salutation == null)
        {
            FillShippingBillingAddress();
        }
        else
        {
            SalutationRadioButtonList.SelectedIndex                 = -1;
            SalutationRadioButtonList.Items.FindByValue(Order.ShippingAddress.Salutation).Selected = true;

            FirstNameTextBox.Text                                   = Order.ShippingAddress.FirstName;
            LastNameTextBox.Text                                    = Order.ShippingAddress.LastName;
            Address1TextBox.Text                                    = Order.ShippingAddress.Address1;
            Address2TextBox.Text                                    = Order.ShippingAddress.Address2;
            ZIPTextBox.Text                                         = Order.ShippingAddress.PostalCode;
            CityTextBox.Text                                        = Order.ShippingAddress.City;

            CountryDropDown.SelectedIndex                           = -1;
            // The stored shipping country is matched against the country list's values, which is
            // what SaveShippingAddress writes from CountryDropDown.
            CountryDropDown.Items.FindByValue(Order.ShippingAddress.Country).Selected = true;

            PhoneTextBox.Text                                       = Order.ShippingAddress.Phone;
            EMailTextBox.Text                                       = Order.ShippingAddress.EMail;
        }
    }

    // ------------------------------------------------------------------------
    // Delete Operation

    protected void ProductGrid_RowDeleting(Object sender, GridViewDeleteEventArgs e)
    {
        // Deletion happens in two steps: the row's ID key is kept in view state and the
        // confirmation panel is shown. DeleteDeleteButton_Click then deletes using that key, while
        // DeleteCancelButton_Click only hides the panel.
        ViewState.Add("OrderProductID", ProductGrid.DataKeys[e.RowIndex].Value.ToString ());
        DeletePanel.Visible = true;
        BoundProductGrid();
    }

    protected void DeleteCancelButton_Click(object sender, EventArgs e)
    {
        DeletePanel.Visible = false;
    }

    protected void DeleteDeleteButton_Click(object sender, EventArgs e)
    {
        // An OrderProduct with only its ID set is enough to delete the line. The grid is rebound
        // here, and Page_PreRender rebinds it again.
        OrderProduct OrderProduct = new OrderProduct();
        OrderProduct.ID = Convert.ToInt32(ViewState["OrderProductID"]);
        OrderProduct.DeleteProduct();
        DeletePanel.Visible = false;
        BoundProductGrid();
    }

    // ------------------------------------------------------------------------
    // Search Mask
    // ------------------------------------------------------------------------

    private void SearchProduct (string sorting, string direction)
    {
        // Searches with the search mask's article number, offer flag, manufacturer, categories and
        // title in MaskLanguage, where a manufacturer of "" means no filter. The sort field and
        // direction come from the caller.
        Products    Products            = new Products();

        Products.Sorting       = sorting;
        Products.SortDirection = direction;

        Products.Search (ArtNrSearchTextBox.Text, PromotionsSearchCheckBox.Checked, ManufacturerSearchDropDownList.SelectedValue, SearchCategoryOverview.SelectedCatIDs, TitleSearchTextBox.Text, MaskLanguage);

        SearchResultGrid.DataSource         = Products;
        SearchResultGrid.DataKeyNames       = new string[] { "ID" };
        SearchResultGrid.DataBind();

        SearchResultGridDiv.Visible         = true;

        // An empty result shows the not-found message, and any hits clear it.
        if (Products.Count == 0)
        {
            SearchMessage.Text = CULabelling.getString("SearchNothingFoundMessage");
        }
        else
        {
            SearchMessage.Text = "";
        }

        SearchCategoryOverview.InitCategoryList();
    }

    // ------------------------------------------------------------------------

    private void CancelSearchDialog()
    {
        // Closes the search panel, clears the article number, the offer flag and the category
        // selection, and shows the drop-downs that OrderSearchButton_Click hid.
        SearchPanel.Visible = false;
        SearchResultGridDiv.Visible = false;
        ArtNrSearchTextBox.Text = "";
        PromotionsSearchCheckBox.Checked = false;
        SearchCategoryOverview.SelectedCatIDs = new string[0];
        ActivateDropDowns (true);
    }

    // ------------------------------------------------------------------------

    protected void SearchButton_Click(object sender, EventArgs e)
    {
        // A new search always starts sorted ascending by product number.
        SearchProduct("productNr", "asc");
    }

    protected void SearchCancelButton_Click(object sender, EventArgs e)
    {
        CancelSearchDialog();
    }

    protected void SearchResultGrid_Sorting(object sender, GridViewSortEventArgs e)
    {
        // A sort expression holds three space-separated parts: column index, field and direction.
        // For "2 price Ascending", column 2's expression becomes "2 price Descending" and the
        // search runs with "Desc", so the next click on that header sorts ascending again. A field
        // name containing a space would shift the parts.
        int     SortColumn      = Convert.ToInt32(e.SortExpression.Split(' ')[0]);
        string  SortExpression  = e.SortExpression.Split(' ')[1];
        string  SortDirection   = e.SortExpression.Split(' ')[2];

        if (SortDirection == "Ascending")
        {
            SearchResultGrid.Columns[SortColumn].SortExpression =
                e.SortExpression.Replace("Ascending", "Descending");
            SearchProduct(SortExpression, "Desc");
        }
        else
        {
            SearchResultGrid.Columns[SortColumn].SortExpression =
                e.SortExpression.Replace("Descending", "Ascending");
            SearchProduct(SortExpression, "Asc");
        }
    }

    // ------------------------------------------------------------------------
    // Button Operations
    // ------------------------------------------------------------------------

    protected void NewImageButton_Click (object sender, ImageClickEventArgs e)
    {
        // Marks a new, not yet created order with OrderID "0", opens the product panel and goes
        // straight to the search panel. The order itself is created when the first product is
        // added.
        ViewState.Add("OrderID", "0");
        NewOrder.Visible = false;
        OrderPanel.Visible = true;
        OrderProductPanel.Visible = true;
        OrderShippingPanel.Visible = false;
        SearchCategoryOverview.EnableSearch = true;
        SearchCategoryOverview.InitCategoryList();

        SearchPanel.Visible = true;
	}

    // ------------------------------------------------------------------------

    protected void OrderSearchButton_Click(object sender, EventArgs e)
    {
        // Opens an empty search: old results are cleared, categories are deselected, and the
        // address drop-downs are hidden until CancelSearchDialog runs.
        SearchPanel.Visible = true;
        SearchResultGrid.DataSource = null;
        SearchResultGrid.DataBind();

        ActivateDropDowns(false);

        SearchCategoryOverview.EnableSearch = true;
        SearchCategoryOverview.SelectedCatIDs = new string[0];
        SearchResultGridDiv.Visible = false;
        SearchCategoryOverview.InitCategoryList();
    }

    // ------------------------------------------------------------------------

    protected void OrderSaveButton_Click(object sender, EventArgs e)
    {
        // Saves the grid's line fields with status 3, then the order and its billing address.
        // After this, DeleteAddedProducts, which only changes lines with status 1, no longer
        // touches these lines.
        Order.OrderID = Convert.ToInt32(ViewState["OrderID"]);
        SaveProductProperties(3);
        SaveOrder();

        // The shipping mask is shown when ShowOrderDeliveryMask is anything other than empty or
        // "0". Otherwise the page is reloaded by a redirect, which carries no view state, so
        // Page_PreRender shows the new-order view unless OrderIDValue is set.
        if (Renmenex.ContentUpdate.Utility.GetSettingValue ("ShowOrderDeliveryMask") != "" && Renmenex.ContentUpdate.Utility.GetSettingValue ("ShowOrderDeliveryMask") != "0")
        {
            OrderProductPanel.Visible = false;
            FlagFixProductPanel = true;
            OrderShippingPanel.Visible = true;

            // FillOrderInfos and FillShippingAddress each set Order.OrderID from view state before
            // they read the order.
            FillOrderInfos();
            FillShippingAddress();
        }
        else
        {
            Response.Redirect(Request.Url.AbsoluteUri);
        }
    }

    // ------------------------------------------------------------------------

    protected void OrderCancelButton_Click(object sender, EventArgs e)
    {
        // Cancelling marks lines with status 1 as 99. When the order has status 5, which
        // SearchResultGrid_RowCommand gives to orders it created, the order is marked 99 as well;
        // the control then returns to the new-order view.
        Order.OrderID       = Convert.ToInt32(ViewState["OrderID"]);
        DeleteAddedProducts();
        if (Order.Status == 5)
        {
            Order.Status = 99;
            Order.SaveOrder();
        }

        ViewState.Add("OrderID", "0");
        OrderPanel.Visible  = false;
        NewOrder.Visible    = true;
    }

    /// <summary>
    /// Methods deletes added products from the order
    /// </summary>
    private void DeleteAddedProducts ()
    {
        // Walks the grid rows and the order lines with the same index; only lines with status 1
        // are changed to 99 and saved.
        for (int i = 0; i < ProductGrid.Rows.Count; i++)
        {
            if (((Product) Order.OrderProducts[i]).Status == 1)
            {
                ((Product) Order.OrderProducts[i]).Status = 99;
                Order.OrderProducts[i].UpdateProduct();
            }
        }
    }

    // ------------------------------------------------------------------------

    protected void ShippingSaveButton_Click(object sender, EventArgs e)
    {
        // After saving, the redirect reloads the page without view state, which closes the order.
        SaveShippingAddress();
        Response.Redirect (Request.Url.AbsoluteUri);
    }

    /// <summary>
    /// Leaves without saving the shipping mask; the order and its lines keep only what was saved
    /// earlier.
    /// </summary>
    protected void ShippingCancelButton_Click(object sender, EventArgs e)
    {
        ViewState.Add("OrderID", "0");
        OrderPanel.Visible  = false;
        NewOrder.Visible    = true;
    }

    // ------------------------------------------------------------------------
    // Product Search
    // ------------------------------------------------------------------------

    protected void SearchResultGrid_RowCommand(object sender, GridViewCommandEventArgs e)
    {
        // Only the AddProduct command is handled. Its argument is the row index that
        // SearchResultGrid_RowDataBound put on the select button, and selecting that row makes
        // SelectedValue the product's ID key.
        if (e.CommandName != "AddProduct") return;
        SearchResultGrid.SelectedIndex  = int.Parse(e.CommandArgument.ToString());

        int status = 1;

        // With OrderID 0 no order exists yet, so one is created with status 5 and its new ID is
        // stored in view state. Adding to an existing order uses status 1.
        if (Convert.ToInt32(ViewState["OrderID"]) == 0)
        {
            Order.CreateNewOrder();
            status = 5;
            ViewState.Add ("OrderID", Order.OrderID.ToString());
        }

        // A separate Order with the ID from view state adds the product, takes the contact's ID
        // and is saved with the chosen status.
        Order order     = new Order();
        order.OrderID   = Convert.ToInt32(ViewState["OrderID"]);
        order.Status    = status;
        order.AddProduct(Convert.ToInt32(SearchResultGrid.SelectedValue), 1, "", 1);
        order.ContactID = Convert.ToInt32(Contact.ContactID);
        order.SaveOrder();

        BoundProductGrid();

        // The search results are cleared and the search panel closed, which leaves the order panel
        // on the product view.
        SearchResultGrid.DataSource	= null;
        SearchResultGrid.DataBind();

        SearchPanel.Visible = false;
        OrderPanel.Visible = true;
        OrderShippingPanel.Visible = false;
    }

    // ------------------------------------------------------------------------

    protected void SearchResultGrid_RowDataBound (Object sender, GridViewRowEventArgs e)
    {
        // Each select button carries its row index as its command argument, which
        // SearchResultGrid_RowCommand reads.
        if (e.Row.RowType == DataControlRowType.DataRow)
        {
            ImageButton buttonSelect = (ImageButton)e.Row.FindControl ("SelectButton");
            buttonSelect.CommandArgument = e.Row.RowIndex.ToString ();
        }
    }
}
