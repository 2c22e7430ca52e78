/*
 * Provides an ASP.NET user control for entering and editing one expense line (quantity, amount,
 * customer, project, billing type, status, description) on a report date. The host page sets
 * CU_Contact and CurrentReportDate, and sets ExpenseId to load an existing expense through
 * FillFields; ResetControls puts the form back into new-entry mode. Choosing a customer or project
 * in the suggestion boxes fills in the other box, and a customer with a single project gets that
 * project filled in. Saving inserts or updates the record according to ExpenseId, then resets the
 * form. Host pages listen to the public events to run searches, react to a chosen customer and
 * refresh after a save or cancel.
 */
namespace Renmenex.Reporting.UI
{
  using System;
  using System.Web;
  using System.Web.Security;
  using System.Web.UI;
  using System.Web.UI.WebControls;
  using System.Web.UI.WebControls.WebParts;
  using System.Web.UI.HtmlControls;
  using Renmenex;

  /// <summary>
  /// Reporting Expenses UI
  /// </summary>
  public class Expenses : System.Web.UI.UserControl
  {
    #region Delegates

    /// <summary>
    /// Backing delegate for SearchContact; raised by both search button handlers with no null
    /// check, so a handler must be attached before either button is clicked.
    /// </summary>
    private Delegates.ActionEventHandler searchContactDel;
    public event Delegates.ActionEventHandler SearchContact
    {
      // Lock-free add: combines the new handler with the current list and publishes it only if the
      // field still holds the list that was read; if another thread changed it meanwhile,
      // CompareExchange returns that newer list and the loop retries with it.
      add
      {
        Delegates.ActionEventHandler handler = this.searchContactDel;
        Delegates.ActionEventHandler prev;
        do
        {
          prev = handler;
          Delegates.ActionEventHandler next = (Delegates.ActionEventHandler)System.Delegate.Combine(prev, value);
          handler = System.Threading.Interlocked.CompareExchange<Delegates.ActionEventHandler>(ref this.searchContactDel, next, prev);
        } while (handler != prev);
      }
      // Lock-free remove, using the same compare-and-retry loop as add, so concurrent subscribers
      // never overwrite each other's changes.
      remove
      {
        Delegates.ActionEventHandler handler = this.searchContactDel;
        Delegates.ActionEventHandler prev;
        do
        {
          prev = handler;
          Delegates.ActionEventHandler next = (Delegates.ActionEventHandler)System.Delegate.Remove(prev, value);
          handler = System.Threading.Interlocked.CompareExchange<Delegates.ActionEventHandler>(ref this.searchContactDel, next, prev);
        } while (handler != prev);
      }
    }
    /// <summary>
    /// Backing delegate for SearchProject; ProjectSearchButton_Click passes the typed project text
    /// and the selected customer id, so the search can be narrowed to that customer.
    /// </summary>
    private Delegates.ProjectSearchHandler searchProjectDel;
    public event Delegates.ProjectSearchHandler SearchProject
    {
      // Same compare-and-retry combine as the other event accessors.
      add
      {
        Delegates.ProjectSearchHandler handler = this.searchProjectDel;
        Delegates.ProjectSearchHandler prev;
        do
        {
          prev = handler;
          Delegates.ProjectSearchHandler next = (Delegates.ProjectSearchHandler)System.Delegate.Combine(prev, value);
          handler = System.Threading.Interlocked.CompareExchange<Delegates.ProjectSearchHandler>(ref this.searchProjectDel, next, prev);
        } while (handler != prev);
      }
      // Same compare-and-retry removal as the other event accessors.
      remove
      {
        Delegates.ProjectSearchHandler handler = this.searchProjectDel;
        Delegates.ProjectSearchHandler prev;
        do
        {
          prev = handler;
          Delegates.ProjectSearchHandler next = (Delegates.ProjectSearchHandler)System.Delegate.Remove(prev, value);
          handler = System.Threading.Interlocked.CompareExchange<Delegates.ProjectSearchHandler>(ref this.searchProjectDel, next, prev);
        } while (handler != prev);
      }
    }

    /// <summary>
    /// Backing delegate for CopyExpense; nothing in this control raises it.
    /// </summary>
    private Delegates.ActionEventHandler copyExpenseDel;
    public event Delegates.ActionEventHandler CopyExpense
    {
      // Same compare-and-retry combine as the other event accessors.
      add
      {
        Delegates.ActionEventHandler handler = this.copyExpenseDel;
        Delegates.ActionEventHandler prev;
        do
        {
          prev = handler;
          Delegates.ActionEventHandler next = (Delegates.ActionEventHandler)System.Delegate.Combine(prev, value);
          handler = System.Threading.Interlocked.CompareExchange<Delegates.ActionEventHandler>(ref this.copyExpenseDel, next, prev);
        } while (handler != prev);
      }
      // Same compare-and-retry removal as the other event accessors.
      remove
      {
        Delegates.ActionEventHandler handler = this.copyExpenseDel;
        Delegates.ActionEventHandler prev;
        do
        {
          prev = handler;
          Delegates.ActionEventHandler next = (Delegates.ActionEventHandler)System.Delegate.Remove(prev, value);
          handler = System.Threading.Interlocked.CompareExchange<Delegates.ActionEventHandler>(ref this.copyExpenseDel, next, prev);
        } while (handler != prev);
      }
    }

    /// <summary>
    /// Backing delegate for SaveExpense; raised with two nulls after a successful save and also
    /// after cancel, so listeners should refresh the same way in both cases.
    /// </summary>
    private Delegates.ActionEventHandler saveExpenseDel;
    public event Delegates.ActionEventHandler SaveExpense
    {
      // Same compare-and-retry combine as the other event accessors.
      add
      {
        Delegates.ActionEventHandler handler = this.saveExpenseDel;
        Delegates.ActionEventHandler prev;
        do
        {
          prev = handler;
          Delegates.ActionEventHandler next = (Delegates.ActionEventHandler)System.Delegate.Combine(prev, value);
          handler = System.Threading.Interlocked.CompareExchange<Delegates.ActionEventHandler>(ref this.saveExpenseDel, next, prev);
        } while (handler != prev);
      }
      // Same compare-and-retry removal as the other event accessors.
      remove
      {
        Delegates.ActionEventHandler handler = this.saveExpenseDel;
        Delegates.ActionEventHandler prev;
        do
        {
          prev = handler;
          Delegates.ActionEventHandler next = (Delegates.ActionEventHandler)System.Delegate.Remove(prev, value);
          handler = System.Threading.Interlocked.CompareExchange<Delegates.ActionEventHandler>(ref this.saveExpenseDel, next, prev);
        } while (handler != prev);
      }
    }

    /// <summary>
    /// Backing delegate for CompanySelected; raised from SetContact and from both branches of
    /// SuggestionBox_TextChanged with the chosen customer id.
    /// </summary>
    private Delegates.ActionEventHandler companySelectedDel;
    public event Delegates.ActionEventHandler CompanySelected
    {
      // Same compare-and-retry combine as the other event accessors.
      add
      {
        Delegates.ActionEventHandler handler = this.companySelectedDel;
        Delegates.ActionEventHandler prev;
        do
        {
          prev = handler;
          Delegates.ActionEventHandler next = (Delegates.ActionEventHandler)System.Delegate.Combine(prev, value);
          handler = System.Threading.Interlocked.CompareExchange<Delegates.ActionEventHandler>(ref this.companySelectedDel, next, prev);
        } while (handler != prev);
      }
      // Same compare-and-retry removal as the other event accessors.
      remove
      {
        Delegates.ActionEventHandler handler = this.companySelectedDel;
        Delegates.ActionEventHandler prev;
        do
        {
          prev = handler;
          Delegates.ActionEventHandler next = (Delegates.ActionEventHandler)System.Delegate.Remove(prev, value);
          handler = System.Threading.Interlocked.CompareExchange<Delegates.ActionEventHandler>(ref this.companySelectedDel, next, prev);
        } while (handler != prev);
      }
    }
    #endregion

    #region fields

    /// <summary>
    /// Define language for the labelling
    /// </summary>
    protected Renmenex.Labelling.Labelling CULabelling;

    /// <summary>
    /// The mask language
    /// </summary>
    protected int MaskLanguage;

    /// <summary>
    /// Controls declared by the markup; Page_Load reads their ClientIDs to build the client-side
    /// script calls.
    /// </summary>
    protected UpdatePanel ExpensesUpdatePanel;
    protected Panel ExpensesPanel;
    protected Label QuantityLabel;
    protected TextBox QuantityTextBox;
    protected Label AmountLabel;
    protected TextBox AmountTextBox;
    protected Label TotalLabel;
    protected TextBox TotalTextBox;
    protected SuggestionBox CompanySuggestionBox;
    protected ImageButton CompanySearchButton;
    protected TextBox CompanyTextBox;
    protected Panel ProjectPanel;
    protected SuggestionBox ProjectSuggestionBox;
    protected ImageButton ProjectSearchButton;
    protected Label ProfitableLabel;
    protected DropDownList ProfitableDropDown;
    protected Label StatusLabel;
    protected DropDownList StatusDropDown;
    protected Label DescriptionLabel;
    protected Label TextCounterLabel;
    protected Label TextCounterSpan;
    protected TextBox DescriptionTextBox;
    protected LinkButton CancelButton;
    protected LinkButton SaveButton;

    #endregion

    #region Properties

    /// <summary>
    /// Gets or sets the date of current report
    /// </summary>
    public string CurrentReportDate
    {
      get
      {
        // Calls ToString on the stored value, so the property must be set before it is read, as
        // SaveButton_Click does.
        return ViewState["CurrentReportDate"].ToString();
      }
      set
      {
        // Assigning the date also moves focus to the quantity box and checks the selected project,
        // but only while the control is visible.
        ViewState["CurrentReportDate"] = value;
        if (this.Visible)
        {
          // set focus
          Utility.SetFocus(this.QuantityTextBox);
          // A project may have become inactive since it was selected; this clears it before the
          // user saves under the new date.
          CheckProjectActivity();
        }
      }
    }

    /// <summary>
    /// Gets or sets the Id of current Expenses
    /// </summary>
    public string ExpenseId
    {
      get
      {
        // The first read stores "0", which marks a new expense for SaveButton_Click and
        // FillFields.
        if (ViewState["eid"] == null)
        {
          ViewState.Add("eid", "0");
        }
        return ViewState["eid"].ToString();
      }
      set
      {
        // An empty string or "0" only switches to new-entry mode; any other id loads that expense
        // into the form.
        ViewState.Add("eid", value);
        if (value != "" && value != "0")
        {
          // The id is already stored in ViewState at this point, which FillFields relies on when
          // it checks ExpenseId.
          FillFields(value);
        }
      }
    }

    /// <summary>
    /// Gets or sets the current user
    /// </summary>
    public string CU_Contact
    {
      get
      {
        // The contact id is passed as the owner of the expense on insert and update.
        return ViewState["contactid"].ToString();
      }
      set
      {
        ViewState["contactid"] = value;
      }
    }

    #endregion

    #region methods

    /// <summary>
    /// Clears both the id and the text of the project box when the chosen project is reported as
    /// inactive; does nothing when no project is chosen.
    /// </summary>
    private void CheckProjectActivity()
    {
      if (this.ProjectSuggestionBox.HiddenField.Value != "")
        if (!(Project.IsActive(this.ProjectSuggestionBox.HiddenField.Value)))
          this.ProjectSuggestionBox.HiddenField.Value = this.ProjectSuggestionBox.TextBox.Text = "";
    }

    /// <summary>
    /// set contact in company suggestion box for add order over contact detail page
    /// </summary>
    public void SetContact(string contactid)
    {
      // Loads the contact and shows its company in the customer box, with the contact id as the
      // hidden value.
      Renmenex.Contact.Contact contact = new Renmenex.Contact.Contact(contactid);

      this.CompanySuggestionBox.HiddenField.Value = contact.ContactID;
      this.CompanySuggestionBox.TextBox.Text = contact.Company;

      // The returned array holds the project id at index 0 and its name at index 1; an empty array
      // means no single project was found.
      string[] OneOpenProject = company.GetSingleProject(contactid);
      // opens only one single project
      if (OneOpenProject.Length > 0)
      {
        this.ProjectSuggestionBox.TextBox.Text = OneOpenProject[1];
        this.ProjectSuggestionBox.HiddenField.Value = OneOpenProject[0];
        // With the project filled in, the next field to fill is the billing drop-down, so focus
        // moves there.
        Utility.SetFocus(this.ProfitableDropDown);
      }
      else
      {
        this.ProjectSuggestionBox.HiddenField.Value = "";
        this.ProjectSuggestionBox.TextBox.Text = "";
      }

      // Tells listeners which customer is now selected.
      this.companySelectedDel(null, contact.ContactID);
    }

    /// <summary>
    /// multiplay quantity with amount
    /// </summary>
    private void SetTotalAmount()
    {
      // Reads the two text boxes as numbers; the total is written only when both are non-zero, so
      // a zero or unreadable entry leaves the total box unchanged.
      int count = Convert.ToInt32(DB.ToInt32(QuantityTextBox.Text));
      double price = Convert.ToDouble(DB.ToDouble(AmountTextBox.Text));
      // Example: quantity 3 and amount 12.5 give 37.5, shown as "37.50"; 1200 times 2 gives
      // "2,400.00", with separators from the current culture.
      if (count != 0 && price != 0.0)
        TotalTextBox.Text = (count * price).ToString("###,##0.00");
    }

    /// <summary>
    /// Fills both suggestion boxes from a project; the project box keeps MainProjectID, not the id
    /// passed in.
    /// </summary>
    public void SetProject(string pid)
    {
      Project project = new Project(pid);
      ProjectSuggestionBox.HiddenField.Value = project.MainProjectID.ToString();
      ProjectSuggestionBox.TextBox.Text = project.ProjectName;
      this.CompanySuggestionBox.HiddenField.Value = project.CompanyID.ToString();
      this.CompanySuggestionBox.TextBox.Text = project.CompanyName;
    }

    #endregion

    #region Events

    /// <summary>
    /// Handles the Load event of the Page control.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    protected void Page_Load(object sender, EventArgs e)
    {
      // If the UI language cannot be read, MaskLanguage keeps its default of 0, and labels load
      // for that value.
      try
      {
        this.MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
      }
      catch
      {
      }

      this.CULabelling = new Renmenex.Labelling.Labelling(this.MaskLanguage);

      // Scripts, drop-down contents and labels are set up only on the first request; later
      // postbacks keep what is already in the controls.
      if (!IsPostBack)
      {
        // Quantity Textbox validation on blur
        QuantityTextBox.Attributes["onblur"] = "validatequantity(this, false, '" + AmountTextBox.ClientID + "', '" + QuantityTextBox.ClientID + "', '" + TotalTextBox.ClientID + "')";
        // Amount Textbox validation on blur
        AmountTextBox.Attributes["onblur"] = "validateamount(this, false, '" + AmountTextBox.ClientID + "', '" + QuantityTextBox.ClientID + "', '" + TotalTextBox.ClientID + "')";

        // init reason & status drop down list
        InitDDL();

        // text count implementation for description text box
        DescriptionTextBox.Attributes["onkeydown"] = DescriptionTextBox.Attributes["onchange"] = DescriptionTextBox.Attributes["onkeypress"] = DescriptionTextBox.Attributes["onkeyup"] = String.Format("TextCounter('{0}','{1}',{2})", DescriptionTextBox.ClientID, TextCounterSpan.ClientID, TextCounterSpan.Attributes["DefaultText"]);

        // labelling of controls
        this.Labelling();
        // While a suggestion list is open, the drop-downs in ExpensesPanel are hidden, and they
        // are shown again when it closes.
        this.CompanySuggestionBox.OnShowing = this.ProjectSuggestionBox.OnShowing = "function(){hidedropdowns('" + ExpensesPanel.ClientID + "', 'hidden');}";
        this.CompanySuggestionBox.OnHiding = this.ProjectSuggestionBox.OnHiding = "function(){hidedropdowns('" + ExpensesPanel.ClientID + "', 'visible');}";
      }
      // Runs on every load, postbacks included, so the total follows the posted quantity and
      // amount.
      SetTotalAmount();
    }

    /// <summary>
    /// Labelling of standard controls
    /// </summary>
    private void Labelling()
    {
      // The label keys are looked up in the language chosen in Page_Load.
      this.QuantityLabel.Text = this.CULabelling.getString("QuantityLabel");
      this.AmountLabel.Text = this.CULabelling.getString("BetragLabel");
      this.TotalLabel.Text = this.CULabelling.getString("TotalLabel");
      this.CompanySuggestionBox.Caption = this.CULabelling.getString("KundeLabel");
      this.ProjectSuggestionBox.Caption = this.CULabelling.getString("ProjectLabel");
      this.ProfitableLabel.Text = this.CULabelling.getString("VerrechnungLabel");
      this.StatusLabel.Text = this.CULabelling.getString("StatusLabel");
      this.DescriptionLabel.Text = this.CULabelling.getString("DescriptionLabel");
      this.TextCounterLabel.Text = this.CULabelling.getString("ZeichenLabel") + ":";
      this.CancelButton.Text = this.CULabelling.getString("CancelButton");
      this.SaveButton.Text = this.CULabelling.getString("SaveButton");
      this.CompanySearchButton.AlternateText = this.CULabelling.getString("KundeSuchenLabel");
      this.ProjectSearchButton.AlternateText = this.CULabelling.getString("ProjektSuchenLabel");
    }

    /// <summary>
    /// Initializes the DDL.
    /// </summary>
    private void InitDDL()
    {
      // clear drop down items
      this.StatusDropDown.Items.Clear();
      // Both lists are cleared so the fill methods do not add a second copy of the items.
      this.ProfitableDropDown.Items.Clear();

      // fill profitable drop down
      Renmenex.Reporting.Report.FillReportProfitabilityDropDown(ref this.ProfitableDropDown);
      // fill status drop down
      Renmenex.Reporting.Report.FillReportStatusDropDown(ref this.StatusDropDown, false);

      // set default to completely profitable and offen
      this.ProfitableDropDown.SelectedIndex =
      this.StatusDropDown.SelectedIndex = 1;
    }

    /// <summary>
    /// Resets the controls.
    /// </summary>
    public void ResetControls()
    {
      // fill status drop down
      Renmenex.Reporting.Report.FillReportStatusDropDown(ref this.StatusDropDown, true);
      // always enable on reset
      DisableControls(false);

      // Setting ExpenseId to "" does not call FillFields and marks the form as new, so the next
      // save inserts.
      this.ExpenseId =
      this.QuantityTextBox.Text =
      this.AmountTextBox.Text =
      this.TotalTextBox.Text =
      this.CompanySuggestionBox.TextBox.Text =
      this.CompanySuggestionBox.HiddenField.Value =
      this.ProjectSuggestionBox.TextBox.Text =
      this.ProjectSuggestionBox.HiddenField.Value = "";

      // Index 1 picks the second item of each list, the same default that InitDDL sets.
      this.ProfitableDropDown.SelectedIndex =
      this.StatusDropDown.SelectedIndex = 1;

      // The counter restarts at 200, the number FillFields subtracts the description length from.
      this.DescriptionTextBox.Text = "";
      this.TextCounterSpan.Text = "200";

      // set focus
      Utility.SetFocus(this.QuantityTextBox);
    }

    /// <summary>
    /// Validate Controls
    /// </summary>
    protected void ValidateControls()
    {
      // labels inside report panel
      foreach (Control c in this.Page.FindControl("ReportPanel").Controls)
      {
        // Checks every direct child of the page's ReportPanel, then the labels and text boxes of
        // the two suggestion boxes, which are not among those children.
        Utility.ValidateControl(c);
      }

      Utility.ValidateControl(this.CompanySuggestionBox.Label);
      Utility.ValidateControl(this.CompanySuggestionBox.TextBox);
      Utility.ValidateControl(this.ProjectSuggestionBox.Label);
      Utility.ValidateControl(this.ProjectSuggestionBox.TextBox);
    }

    /// <summary>
    /// Handles the TextChanged event of the SuggestionBox control.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="value">The value.</param>
    protected void SuggestionBox_TextChanged(object sender, object value)
    {
      // if company select then search for project based on the company Id
      if (sender.Equals(this.CompanySuggestionBox))
      {
        // Stores the chosen customer in the session so that other parts of the page can read it.
        Session["reportSelectedCompany"] = value;
        // add parameter company suggestion box 
        ProjectSuggestionBox.CompanyId = CompanySuggestionBox.HiddenField.Value;

        // check for single project

        int companyId = DB.ToInt32(value);
        {
          // Uses the same single-project lookup as SetContact; when there is no single project the
          // project box is cleared and focused so that the user picks one.
          string[] OneOpenProject = company.GetSingleProject(companyId.ToString());
          // opens only one single project
          if (OneOpenProject.Length > 0)
          {
            this.ProjectSuggestionBox.TextBox.Text = OneOpenProject[1];
            this.ProjectSuggestionBox.HiddenField.Value = OneOpenProject[0];
            Utility.SetFocus(this.ProfitableDropDown);
          }
          else
          {
            Utility.SetFocus(this.ProjectSuggestionBox.TextBox);
            this.ProjectSuggestionBox.HiddenField.Value =
                this.ProjectSuggestionBox.TextBox.Text = string.Empty;
          }
        }

        // Raised with the raw value from the suggestion box.
        this.companySelectedDel(null, value);
      }
      // project select then get company from project
      else if (sender.Equals(this.ProjectSuggestionBox))
      {
        // Only a value that converts to a non-zero id loads the project; otherwise the customer
        // box is left as it is.
        if (DB.ToInt32(value) != 0)
        {
          // The project determines its customer, so the customer box, the session entry and the
          // CompanySelected event are all updated from it.
          Project project = new Project(value);
          this.CompanySuggestionBox.TextBox.Text = project.CompanyName;
          this.CompanySuggestionBox.HiddenField.Value = project.CompanyID.ToString();
          Session["reportSelectedCompany"] = project.CompanyID;
          this.companySelectedDel(null, project.CompanyID);
        }
        // Focus moves on to the billing drop-down in either case.
        Utility.SetFocus(this.ProfitableDropDown);
      }
    }

    /// <summary>
    /// Handles the Click event of the SaveButton control.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    protected void SaveButton_Click(object sender, EventArgs e)
    {
      // Only validators in the "RVG" group are checked.
      this.Page.Validate("RVG");

      if (this.Page.IsValid)
      {
        // A non-empty, non-"0" ExpenseId updates that record; anything else inserts a new one.
        if (this.ExpenseId != "" && this.ExpenseId != "0")
        {
          // The customer and project are saved by the ids in the hidden fields, not by the visible
          // text; the signed-in contact and the current time are passed along with the form
          // values.
          Renmenex.Reporting.Expenses.Update(this.ExpenseId, this.CU_Contact, this.CurrentReportDate, QuantityTextBox.Text, AmountTextBox.Text, DescriptionTextBox.Text, StatusDropDown.SelectedValue, CompanySuggestionBox.HiddenField.Value, ProjectSuggestionBox.HiddenField.Value, ProfitableDropDown.SelectedValue, DateTime.Now, Renmenex.ContentUpdate.Identity.ContactId);
        }
        else
        {
          Renmenex.Reporting.Expenses.Insert(this.CU_Contact, this.CurrentReportDate, QuantityTextBox.Text, AmountTextBox.Text, DescriptionTextBox.Text, StatusDropDown.SelectedValue, CompanySuggestionBox.HiddenField.Value, ProjectSuggestionBox.HiddenField.Value, ProfitableDropDown.SelectedValue, DateTime.Now, Renmenex.ContentUpdate.Identity.ContactId);
        }

        // The form is reset before listeners are told, so they see it in new-entry mode.
        ResetControls();
        this.saveExpenseDel(null, null);
      }
    }

    /// <summary>
    /// Handles the Click event of the SearchButton control.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.Web.UI.ImageClickEventArgs"/> instance containing the event data.</param>
    protected void SearchButton_Click(object sender, ImageClickEventArgs e)
    {
      // The first argument, passed where a sender normally goes, is "1" here and "2" in
      // CompanySearchButton_Click; the listener can tell the two buttons apart by it.
      this.searchContactDel("1", this.CompanySuggestionBox.TextBox.Text);
    }

    /// <summary>
    /// search for customer
    /// </summary>
    protected void CompanySearchButton_Click(object sender, ImageClickEventArgs e)
    {
      // Searches with the customer text as typed.
      this.searchContactDel("2", this.CompanySuggestionBox.TextBox.Text);
    }

    /// <summary>
    /// search for project
    /// </summary>
    protected void ProjectSearchButton_Click(object sender, ImageClickEventArgs e)
    {
      // Passes the project text and the selected customer id.
      this.searchProjectDel("2", this.ProjectSuggestionBox.TextBox.Text, this.CompanySuggestionBox.HiddenField.Value);
    }

    /// <summary>
    /// Discards the input and raises SaveExpense like a save, so the host page refreshes in the
    /// same way.
    /// </summary>
    protected void CancelButton_Click(object sender, EventArgs e)
    {
      ResetControls();
      this.saveExpenseDel(null, null);
    }

    #endregion

    /// <summary>
    /// Fills the fields of expenses in edit mode
    /// </summary>
    /// <param name="id">The id</param>
    public void FillFields(string id)
    {
      // Loads the expense and copies its values into the form, recomputing the total from quantity
      // times amount.
      Renmenex.Reporting.Expenses expenses = new Renmenex.Reporting.Expenses(id);

      QuantityTextBox.Text = expenses.Quantity.ToString();
      AmountTextBox.Text = expenses.Amount.ToString("###,##0.00");
      TotalTextBox.Text = (expenses.Quantity * expenses.Amount).ToString("###,##0.00");
      CompanySuggestionBox.HiddenField.Value = expenses.CustomerId.ToString();
      CompanySuggestionBox.TextBox.Text = expenses.Company;
      ProjectSuggestionBox.HiddenField.Value = expenses.ProjectId.ToString();
      ProjectSuggestionBox.TextBox.Text = expenses.ProjectName;
      ProfitableDropDown.SelectedValue = expenses.ProfitableId.ToString();
      // Expenses with a status id below 2 get the status list built with true, as in
      // ResetControls; others get it built with false.
      Report.FillReportStatusDropDown(ref StatusDropDown, (expenses.StatusId < 2));

      // When called from the ExpenseId setter this is always true, because the id is stored before
      // FillFields runs.
      if (ExpenseId != "" && ExpenseId != "0")
      {
        StatusDropDown.SelectedValue = expenses.StatusId.ToString();
      }
      else
      {
        StatusDropDown.SelectedIndex = 1;
      }
      DescriptionTextBox.Text = expenses.Description;
      // Example: a 50-character description leaves 150 of the 200 characters.
      TextCounterSpan.Text = (200 - expenses.Description.Length).ToString();

      // if expense is not new and the status is refunded or submited to the user then disable Controls
      // otherwise enable the Controls
      DisableControls((this.ExpenseId != "" && this.ExpenseId != "0" && (expenses.StatusId > 1)));
    }

    /// <summary>
    /// Disables the enables controls.
    /// </summary>
    private void DisableControls(bool disable)
    {
      // Switches the editable fields together; the suggestion boxes are changed only through their
      // text boxes, and the search and save buttons are not changed.
      if (disable)
      {
        Utility.DisableControl(QuantityTextBox);
        Utility.DisableControl(AmountTextBox);
        Utility.DisableControl(CompanySuggestionBox.TextBox);
        Utility.DisableControl(ProjectSuggestionBox.TextBox);
        Utility.DisableControl(ProfitableDropDown);
        Utility.DisableControl(StatusDropDown);
        Utility.DisableControl(DescriptionTextBox);

      }
      else
      {
        Utility.EnableControl(QuantityTextBox);
        Utility.EnableControl(AmountTextBox);
        Utility.EnableControl(CompanySuggestionBox.TextBox);
        Utility.EnableControl(ProjectSuggestionBox.TextBox);
        Utility.EnableControl(ProfitableDropDown);
        Utility.EnableControl(StatusDropDown);
        Utility.EnableControl(DescriptionTextBox);
      }
    }

  }
}
