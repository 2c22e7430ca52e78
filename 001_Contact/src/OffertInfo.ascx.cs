/*
 * Shows the offers of one contact in a grid and edits them in an inline form on the same control.
 * The contact comes from the ContactID query value. The request path picks a short three-row view
 * or a paged full view. Grid commands fill or open the form, and the Save, Cancel and delete
 * buttons write or drop the record and then rebind through InitGrid. Between postbacks the state
 * lives only in the controls: hidden boxes carry the offer id and the contact id, and the
 * visibility of NewOfferDiv tells SwitchView which way to toggle.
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
using Renmenex.Contact;
using Renmenex.ContentUpdate;
using Microsoft.ApplicationBlocks.Data;
using System.Data.SqlClient;
using Renmenex.Labelling;
using Utility = Renmenex.ContentUpdate.Utility;

public partial class infocontrols_OffertInfo : System.Web.UI.UserControl
{
    protected Renmenex.Labelling.Labelling CULabelling;
    /// <summary>
    /// Instanzabhängige Texte
    /// </summary>
    protected Renmenex.Contact.Labelling LocRM;
    /// <summary>
    /// Gibt die Sprache der Daten
    /// </summary>
    protected int MaskLanguage;
    /// <summary>
    /// Stays 0 when the query has no ContactID value. int.Parse throws on a value that is not
    /// numeric.
    /// </summary>
    private int ContactID = 0;
    protected void Page_Load(object sender, EventArgs e)
    {
        // Falls back to language 0 when Identity.UILanguageId throws. Both labelling objects are
        // then built for that language.
        MaskLanguage = 0;
        try
        {
            MaskLanguage = Identity.UILanguageId;
        }
        catch { }

        CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
        LocRM = new Renmenex.Contact.Labelling(MaskLanguage.ToString());
        // Runs on every request, postbacks included, so the texts, header captions and validator
        // messages are set again each time and do not depend on view state.
        Labelling();
        if (Request.QueryString["ContactID"] != null)
            ContactID = int.Parse(Request.QueryString["ContactID"]);
        
        // Binding only on the first request keeps the dropdown selections and grid state a user
        // makes across postbacks. Later rebinds happen explicitly after save, delete and paging.
        if (!IsPostBack)
        {
            InitGrid();
            // A path containing Info.aspx means the compact embedded view, whose title links to
            // the Activity page for the same contact. Any other path gets the wide layout.
            if (Request.Path.Contains("Info.aspx"))
            {
                PartContainer.Attributes.Add("class", "PartL");
                TitleLink.HRef = "../Activity.aspx?ContactID=" + ContactID + "&tb=1";
            }
            else
                PartContainer.Attributes.Add("class", "PartXL");
        }
    }

    

    /// <summary>
    /// Loads the current contact's offers and binds them. It is called again after every change,
    /// and each call also rebinds all dropdowns through InitDropDowns.
    /// </summary>
    private void InitGrid()
    {
        Offers offers = new Offers();
        // The compact view limits the list to three rows without paging, while the full view pages
        // through all offers.
        if (Request.Path.Contains("Info.aspx"))
            offers.MaxRows = 3;
        else
            OffertGrid.AllowPaging = true;
        offers.LanguageID = 0;
        offers.ContactID = ContactID;
        offers.Load();
        OffertGrid.DataSource = offers;
        // OfferID as the data key is what lets RowEditing and RowDeleting read the offer id
        // through SelectedValue.
        OffertGrid.DataKeyNames = new string[] { "OfferID" };
        OffertGrid.DataBind();
        InitDropDowns();
    }

    /// <summary>
    /// Fills the five selection lists of the form. Their values are ids that SaveButton_Click
    /// parses with int.Parse, so each list needs a selected item when saving.
    /// </summary>
    private void InitDropDowns()
    {
        // The CompanyID setting must be numeric, or int.Parse throws here.
        Responsibles responsibles = new Responsibles(true, int.Parse(Utility.GetSettingValue("CompanyID")));
        ResponsibleDropDownList.DataSource = responsibles;
        ResponsibleDropDownList.DataTextField = "UserName";
        ResponsibleDropDownList.DataValueField = "ID";
        ResponsibleDropDownList.DataBind();

        Renmenex.Contact.ActivityStatus activityStatus = new Renmenex.Contact.ActivityStatus(MaskLanguage);
        StatusDropDownList.DataSource = activityStatus;
        StatusDropDownList.DataTextField = "ActivityStatusName";
        StatusDropDownList.DataValueField = "ID";
        StatusDropDownList.DataBind();

        Renmenex.Contact.ProjectTypes projectTypes = new Renmenex.Contact.ProjectTypes();
        ProjectTypeDropDownList.DataSource = projectTypes;
        ProjectTypeDropDownList.DataTextField = "ProjectTypeName";
        ProjectTypeDropDownList.DataValueField = "ID";
        ProjectTypeDropDownList.DataBind();

        Renmenex.Contact.OffertTypes offerTypes = new Renmenex.Contact.OffertTypes(MaskLanguage);
        OffertTypeDropDownList.DataSource = offerTypes;
        OffertTypeDropDownList.DataTextField = "OffertTypeName";
        OffertTypeDropDownList.DataValueField = "ID";
        OffertTypeDropDownList.DataBind();
        // The first offer type is the default. When there are fewer than two types the row is
        // hidden, and the single type, if any, is saved without being shown.
        OffertTypeDropDownList.SelectedIndex = 0;
        if (offerTypes.Count < 2)
        {
            OffertTypeListEntry.Visible = false;
        }

        // The origin list offers only contacts flagged as partners, shown by company name.
        Renmenex.Contact.Contacts contacts = new Renmenex.Contact.Contacts();
        contacts.Partner = true;
        contacts.Load();
        OriginDropDownList.DataSource = contacts;
        OriginDropDownList.DataTextField = "Company";
        OriginDropDownList.DataValueField = "ContactID";
        OriginDropDownList.DataBind();
    }

    // alle ausgegebenen Texte werden in diese Methode übergeben
    // hier erfolgt globale Übersetzung durch das CULabelling
    private void Labelling()
    {
        TitleLink.InnerText = CULabelling.getString("OfferOverviewLabel");
        NewImageButton.AlternateText = CULabelling.getString("NewEntryButton");
        OffertNrLabel.InnerText = CULabelling.getString("OffertNrLabel");
        PriorityLabel.Text = CULabelling.getString("PriorityLabel");
        ResponsibleLabel.Text = CULabelling.getString("ResponsibleLabel");
        DatumLabel.Text = CULabelling.getString("DateLabel");
        StatusLabel.Text = CULabelling.getString("StatusLabel");
        ProjectTypeLabel.Text = CULabelling.getString("ProjectTypeLabel");
        OriginLabel.Text = CULabelling.getString("OriginLabel");
        ContactLabel.Text = CULabelling.getString("ContactLabel");
        StartDateLabel.Text = CULabelling.getString("StartDateLabel");
        EndDateLabel.Text = CULabelling.getString("EndDateLabel");
        QuoteLabel.Text = CULabelling.getString("QuoteLabel");
        NoticeLabel.Text = CULabelling.getString("NoticeLabel");
        OffertTypeLabel.Text = CULabelling.getString("OffertTypeLabel");
        SaveButton.Text = CULabelling.getString("SaveButton");
        CancelButton.Text = CULabelling.getString("CancelButton");
        
        CompanyEmployeesLabel.Text = CULabelling.getString("EmployeesLabel");
        SearchTitleLabel.InnerText = CULabelling.getString("SearchLabel");
        SearchNameLabel.Text = CULabelling.getString("NameLabel");
        SearchFirstNameLabel.Text = CULabelling.getString("FirstNameLabel");
        SearchEmailLabel.Text = CULabelling.getString("EmailLabel");
        SearchButton.Text = CULabelling.getString("SearchLabel");

        cusvDate.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
        cusvDateFrom.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
        cusvDateTo.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");

        // The range message template gets three placeholders replaced: [Mark] by the validator's
        // Text, [von] by its MinimumValue and [bis] by its MaximumValue. With a minimum of 0 and a
        // maximum of 100, [von] becomes 0 and [bis] becomes 100. The three expense validators
        // share the message built from Expenses1RangeValidator's limits.
        string strErrorMessage = CULabelling.getString("ValidatorRangeErrorMessage").Replace("[Mark]", Expenses1RangeValidator.Text);
        strErrorMessage = strErrorMessage.Replace("[von]", Expenses1RangeValidator.MinimumValue);
        strErrorMessage = strErrorMessage.Replace("[bis]", Expenses1RangeValidator.MaximumValue);
        Expenses1RangeValidator.ErrorMessage = strErrorMessage;
        Expenses2RangeValidator.ErrorMessage = strErrorMessage;
        Expenses3RangeValidator.ErrorMessage = strErrorMessage;
        // The quote validator gets its own message from its own limits.
        strErrorMessage = CULabelling.getString("ValidatorRangeErrorMessage").Replace("[Mark]", QuoteRangeValidator.Text);
        strErrorMessage = strErrorMessage.Replace("[von]", QuoteRangeValidator.MinimumValue);
        strErrorMessage = strErrorMessage.Replace("[bis]", QuoteRangeValidator.MaximumValue);
        QuoteRangeValidator.ErrorMessage = strErrorMessage;
        OfferValidationSummary.HeaderText = CULabelling.getString("ValidationHeaderLabel");

        SearchGrid.Columns[0].HeaderText = CULabelling.getString("NameLabel");
        SearchGrid.Columns[1].HeaderText = CULabelling.getString("FirstNameLabel");
        SearchGrid.Columns[2].HeaderText = CULabelling.getString("EmailLabel");

        DeleteDeleteButton.Text = CULabelling.getString("OKButton");
        DeleteCancelButton.Text = CULabelling.getString("CancelButton");
        DeleteTextLabel.InnerText = CULabelling.getString("DeleteQuestionMessage ");
        DeleteTitleLabel.InnerText = CULabelling.getString("DeleteLabel");

        // The HTML break puts two captions on separate lines inside one header cell.
        OffertGrid.Columns[0].HeaderText = CULabelling.getString("OffertNrLabel") + "<br />" + CULabelling.getString("DateLabel");
        OffertGrid.Columns[1].HeaderText = CULabelling.getString("KZLabel") + "<br />" + CULabelling.getString("ContactLabel");
        OffertGrid.Columns[2].HeaderText = CULabelling.getString("NoticeLabel");
        OffertGrid.Columns[3].HeaderText = CULabelling.getString("QuoteLabel");
        OffertGrid.Columns[4].HeaderText = LocRM.GetString("ExpensesLabel1");
        OffertGrid.Columns[5].HeaderText = LocRM.GetString("ExpensesLabel2");
        OffertGrid.Columns[6].HeaderText = LocRM.GetString("ExpensesLabel3");
        Expenses1Label.Text = LocRM.GetString("ExpensesLabel1");
        Expenses2Label.Text = LocRM.GetString("ExpensesLabel2");
        Expenses3Label.Text = LocRM.GetString("ExpensesLabel3");
    }

    /// <summary>
    /// Copies one stored offer into the form fields. Each id assigned to a SelectedValue has to
    /// exist in its bound list, otherwise the list rejects the value.
    /// </summary>
    private void LoadOffer(int offerID)
    {
        Renmenex.Contact.Offer offer = new Renmenex.Contact.Offer();
        offer.OfferID = offerID;
        offer.Load();
        // The hidden id is what later makes SaveButton_Click load and update this offer instead of
        // creating one.
        OfferIDTextBox.Value = offer.OfferID.ToString();
        OffertNrValueLabel.InnerText = offer.OfferNr;
        // The checkbox is only set here, never cleared, so ClearOffert has to reset it between
        // uses of the form.
        if (offer.Prio == 1)
            PriorityCheckBox.Checked = true;
        ResponsibleDropDownList.SelectedValue = offer.ResponsibleID.ToString();
        DatumTextBox.Text = offer.OfferDate.ToString("dd.MM.yyyy");
        StatusDropDownList.SelectedValue = offer.OfferStatusID.ToString();
        ProjectTypeDropDownList.SelectedValue = offer.ProjectTypeID.ToString();
        OffertTypeDropDownList.SelectedValue = offer.OfferTypeID.ToString();
        OriginDropDownList.SelectedValue = offer.PartnerID.ToString();
        ContactTextBox.Text = offer.ContactName;
        ContactIDTextBox.Text = offer.ContactID.ToString();
        StartDateTextBox.Text = offer.Startdate.ToString("dd.MM.yyyy");
        EndDateTextBox.Text = offer.Enddate.ToString("dd.MM.yyyy");
        QuoteTextBox.Text = offer.Rating;
        Expenses1TextBox.Text = offer.Licencefee;
        Expenses2TextBox.Text = offer.Service;
        Expenses3TextBox.Text = offer.Subscription;
        NoticeTextBox.Text = offer.Notice;
    }

    /// <summary>
    /// Opens the form for the clicked row without SwitchView, because the form must end up visible
    /// whatever its state was. The grid stays disabled until Save or Cancel.
    /// </summary>
    protected void OffertGrid_RowEditing(object sender, GridViewEditEventArgs e)
    {
        NewOfferDiv.Visible = true;
        NewOrder.Visible = false;
        // Selecting the row makes SelectedValue return that row's OfferID key.
        OffertGrid.SelectedIndex = e.NewEditIndex;
        OffertGrid.Enabled = false;
        LoadOffer(int.Parse(OffertGrid.SelectedValue.ToString()));
    }

    /// <summary>
    /// Parks the row's OfferID in a text box so that DeleteDeleteButton_Click can still read it on
    /// the next postback, after the grid may have changed.
    /// </summary>
    protected void OffertGrid_RowDeleting(object sender, GridViewDeleteEventArgs e)
    {
        OffertGrid.SelectedIndex = e.RowIndex;
        DeleteOffertIDTextBox.Text = OffertGrid.SelectedValue.ToString();
        HideDropDowns(true);
        DeletePanel.Visible = true;
        OffertGrid.Enabled = false;
    }

    /// <summary>
    /// Prepares a new, empty offer. When the page contact is of type 1 it is prefilled as the offer
    /// contact, and today's date is set.
    /// </summary>
    protected void NewImageButton_Click(object sender, ImageClickEventArgs e)
    {
        Contact contact = new Contact(ContactID.ToString());
        if (contact.ContactTypeID=="1")//Person
        {
            ContactIDTextBox.Text = contact.ContactID;
            ContactTextBox.Text = contact.FirstName + " " + contact.SurName;
        }
        DatumTextBox.Text = DateTime.Today.ToString("dd.MM.yyyy");
        try
        {
            // The current user is preselected as responsible. If that id is not in the list, the
            // exception is swallowed and the selection stays as it was.
            ResponsibleDropDownList.SelectedValue = Identity.ContactId.ToString();
        }
        catch { } 
        OffertGrid.Enabled = false;
        // Called while the form is hidden, so the toggle opens it.
        SwitchView();
    }

    /// <summary>
    /// Accepts day-first dotted dates with or without a time part, and year-first dotted dates,
    /// parsed with the current culture. A single-digit day and month match d.M.yyyy. When nothing
    /// matches, TryParseExact leaves the value at DateTime.MinValue, and that value is returned.
    /// </summary>
    private DateTime ParseDate(string strDate)
    {
        string[] sformats ={ "dd.MM.yyyy", 
                             "d.M.yyyy", 
                             "dd.MM.yyyy HH:mm:ss", 
                             "d.M.yyyy h:mm:ss", 
                             "d.M.yyyy hh:mm tt", 
                             "d.M.yyyy hh tt",
                             "d.M.yyyy HH:mm",
                             "yyyy.M.d",
                             "yyyy.M.d HH:mm:ss"
                              };
        DateTime dtdatum;
        DateTime.TryParseExact(strDate.Trim(), sformats, System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, out dtdatum);
        return dtdatum;
    }

    /// <summary>
    /// Builds the offer from the form and stores it. An empty hidden id creates a new offer;
    /// otherwise the stored offer is loaded first, so fields not set below keep their stored
    /// values.
    /// </summary>
    protected void SaveButton_Click(object sender, EventArgs e)
    {
        Contact contact = new Contact(ContactID.ToString());
        Renmenex.Contact.Offer offer = new Renmenex.Contact.Offer();
        if (OfferIDTextBox.Value != "")
        {
            offer.OfferID = int.Parse(OfferIDTextBox.Value);
            offer.Load();
        }
        offer.OfferNr = OffertNrValueLabel.InnerText;
        if (PriorityCheckBox.Checked)
            offer.Prio = 1;
        else
            offer.Prio = 0;
        offer.ResponsibleID = int.Parse(ResponsibleDropDownList.SelectedValue);
        offer.OfferDate = ParseDate(DatumTextBox.Text);
        offer.OfferStatusID = int.Parse(StatusDropDownList.SelectedValue);
        offer.ProjectTypeID = int.Parse(ProjectTypeDropDownList.SelectedValue);
        offer.OfferTypeID = int.Parse(OffertTypeDropDownList.SelectedValue);
        offer.PartnerID = int.Parse(OriginDropDownList.SelectedValue);
        // An empty contact box leaves the loaded or default contact id untouched.
        if (ContactIDTextBox.Text != "")
            offer.ContactID = int.Parse(ContactIDTextBox.Text);
        // For a page contact of type 2 the page contact itself is the company. Otherwise the first
        // employer is used, and without employers CompanyID stays as loaded.
        if (contact.ContactTypeID == "2")//Company
            offer.CompanyID = ContactID;
        else
        {
            if (contact.Employers.Count > 0)
                offer.CompanyID = int.Parse(contact.Employers[0].ContactID);
        }
        // Empty start or end boxes do not overwrite a stored date, so clearing such a box while
        // editing keeps the old date.
        if (StartDateTextBox.Text != "")
            offer.Startdate = ParseDate(StartDateTextBox.Text);
        if (EndDateTextBox.Text != "")
            offer.Enddate = ParseDate(EndDateTextBox.Text);
        offer.Rating = QuoteTextBox.Text;
        offer.Licencefee = Expenses1TextBox.Text;
        offer.Service = Expenses2TextBox.Text;
        offer.Subscription = Expenses3TextBox.Text;
        offer.Notice = NoticeTextBox.Text;
        // The current user becomes the owner on every save, including updates. RowDataBound uses
        // this owner to decide who may edit the row.
        offer.OwnerID = Identity.ContactId;
        offer.Save();
        
        // After the save the form is reset, the grid is rebound with the new data and unlocked,
        // and SwitchView closes the form because it is visible at this point.
        ClearOffert();
        InitGrid();
        OffertGrid.Enabled = true;
        SwitchView();
    }

    /// <summary>
    /// Resets every form field, including the hidden offer id, so the next save starts as a new
    /// offer. A SelectedIndex of -1 clears a list's selection.
    /// </summary>
    private void ClearOffert()
    {
        OfferIDTextBox.Value = "";
        OffertNrValueLabel.InnerText = "";
        PriorityCheckBox.Checked = false;
        ResponsibleDropDownList.SelectedIndex = -1;
        DatumTextBox.Text = "";
        StatusDropDownList.SelectedIndex = -1;
        ProjectTypeDropDownList.SelectedIndex = -1;
        OriginDropDownList.SelectedIndex = -1;
        ContactTextBox.Text = "";
        ContactIDTextBox.Text = "";
        StartDateTextBox.Text = "";
        EndDateTextBox.Text = "";
        QuoteTextBox.Text = "";
        Expenses1TextBox.Text = "";
        Expenses2TextBox.Text = "";
        Expenses3TextBox.Text = "";
        NoticeTextBox.Text = "";
    }

    protected void CancelButton_Click(object sender, EventArgs e)
    {
        ClearOffert();
        OffertGrid.Enabled = true;
        SwitchView();
    }

    /// <summary>
    /// Toggles between the form and the NewOrder area, using NewOfferDiv's visibility as the state.
    /// On opening, the contact search button appears only when the page contact is not of type 1.
    /// </summary>
    private void SwitchView()
    {
        if (NewOfferDiv.Visible)
        {
            NewOfferDiv.Visible = false;
            NewOrder.Visible = true;
        }
        else
        {
            Contact contact = new Contact(ContactID.ToString());
            if (contact.ContactTypeID=="1")//Person
                SearchContactButton.Visible = false;
            else
                SearchContactButton.Visible = true;

            NewOfferDiv.Visible = true;
            NewOrder.Visible = false;
        }
    }

    /// <summary>
    /// The key indexes 0, 1 and 2 follow the DataKeyNames order set in SearchButton_Click
    /// (ContactID, Firstname, Surname), so both places must change together.
    /// </summary>
    protected void SearchGrid_SelectedIndexChanged(object sender, EventArgs e)
    {
        ContactTextBox.Text = SearchGrid.SelectedDataKey[1].ToString()+" "+SearchGrid.SelectedDataKey[2].ToString();
        ContactIDTextBox.Text = SearchGrid.SelectedDataKey[0].ToString();
        HideDropDowns(false);
        SearchPopUp.Visible = false;
    }

    /// <summary>
    /// Searches contacts by name, first name and email, and shows the results for picking one as
    /// the offer contact.
    /// </summary>
    protected void SearchButton_Click(object sender, EventArgs e)
    {
        Contacts contacts = new Contacts();
        contacts.Name = SearchNameTextBox.Text;
        contacts.FirstName = SearchFirstNameTextBox.Text;
        contacts.Email = SearchEmailTextBox.Text;
        contacts.Search();
        SearchGrid.DataSource = contacts;
        SearchGrid.DataKeyNames = new string[] {"ContactID","Firstname","Surname"};
        SearchGrid.DataBind();
        SearchGrid.Visible = true;
    }

    /// <summary>
    /// Hides or shows the four form dropdowns together. It is used whenever the search popup or the
    /// delete panel opens, and again when they close.
    /// </summary>
    private void HideDropDowns(bool hide)
    {
        ResponsibleDropDownList.Visible = !hide;
        StatusDropDownList.Visible = !hide;
        ProjectTypeDropDownList.Visible = !hide;
        OriginDropDownList.Visible = !hide;
    }

    protected void SearchCloseImageButton_Click(object sender, ImageClickEventArgs e)
    {
        SearchPopUp.Visible = false;
        HideDropDowns(false);
    }

    /// <summary>
    /// Fills the employee list of the page contact before the popup opens.
    /// </summary>
    protected void SearchContactButton_Click(object sender, ImageClickEventArgs e)
    {
        Contact company = new Contact(ContactID.ToString());
        Employees contactPersons = company.Employees;
        // The blank first item leaves the list without a real person selected, so choosing any
        // employee changes the index and raises the change event.
        CompanyEmployeesDropDownList.Items.Add(new ListItem("", ""));
        for (int i = 0; i < contactPersons.Count; i++)
        {
            ListItem li = new ListItem();
            li.Text = contactPersons[i].FirstName + " " + contactPersons[i].SurName;
            li.Value = contactPersons[i].ContactID;
            CompanyEmployeesDropDownList.Items.Add(li);
        }
        HideDropDowns(true);
        SearchPopUp.Visible = true;
    }

    protected void CompanyEmployeesDropDownList_SelectedIndexChanged(object sender, EventArgs e)
    {
        // Picking the blank item writes empty text and an empty id, which SaveButton_Click then
        // skips.
        ContactTextBox.Text = CompanyEmployeesDropDownList.SelectedItem.Text;
        ContactIDTextBox.Text = CompanyEmployeesDropDownList.SelectedValue ;
        SearchPopUp.Visible = false;
        HideDropDowns(false);
    }

    protected void DeleteCancelButton_Click(object sender, ImageClickEventArgs e)
    {
        HideDropDowns(false);
        DeletePanel.Visible = false;
    }

    protected void DeleteDeleteButton_Click(object sender, EventArgs e)
    {
        Renmenex.Contact.Offer offer = new Renmenex.Contact.Offer();
        // The id comes from the box filled in OffertGrid_RowDeleting. After the delete the grid is
        // rebound and unlocked.
        offer.OfferID = int.Parse(DeleteOffertIDTextBox.Text);
        offer.Delete();
        HideDropDowns(false);
        DeletePanel.Visible = false;
        OffertGrid.Enabled = true;
        InitGrid();
    }

    protected void DeleteCancelButton_Click(object sender, EventArgs e)
    {
        HideDropDowns(false);
        DeletePanel.Visible = false;
        OffertGrid.Enabled = true;
    }

    /// <summary>
    /// Leaves the command controls in column 7 visible only for users with a role id above 4, or
    /// for the owner or the responsible person of the offer. For everyone else they are hidden.
    /// </summary>
    protected void OffertGrid_RowDataBound(object sender, GridViewRowEventArgs e)
    {
        if (e.Row.RowType == DataControlRowType.DataRow)
        {
            bool enable = false;
            if (Identity.RoleId > 4)
                enable = true;
            else
            {
                if (((Offer)e.Row.DataItem).OwnerID == Identity.ContactId)
                    enable = true;
                else
                {
                    if (((Offer)e.Row.DataItem).ResponsibleID == Identity.ContactId)
                        enable = true;
                }
            }

            if (!enable)
            {
                for (int i = 0; i < e.Row.Cells[7].Controls.Count; i++)
                {
                    e.Row.Cells[7].Controls[i].Visible = false;
                }
            }
        }

        
        // The pager row gets a localized caption put in front of the page numbers.
        if (e.Row.RowType == DataControlRowType.Pager)//Zeile in der page number stehet
        {
            Label lblPage = new Label();
            lblPage.Text = CULabelling.getString("PageLabel");
            lblPage.CssClass = "GridPagerText";
            e.Row.Controls[0].Controls.AddAt(0, lblPage);
        }
    }

    /// <summary>
    /// The grid does not keep its data source across postbacks, so a page change has to reload and
    /// rebind through InitGrid.
    /// </summary>
    protected void OffertGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
    {
        OffertGrid.PageIndex = e.NewPageIndex;
        InitGrid();
    }
}
