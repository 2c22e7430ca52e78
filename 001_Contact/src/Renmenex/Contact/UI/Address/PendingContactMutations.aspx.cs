/*
 * Walks a reviewer through a pending contact change request in three steps. Step 1: choose a
 * request in the grid; its stored search values and comment fill the search part. Step 2: the
 * search control's ContactChosen event builds a PendingContactChange for the chosen contact and
 * request, and the repeater shows the contact's current value, the requested value and an editable
 * value to use for each field. Step 3: the edited values are copied back into that object and
 * three category lists are shown (current, requested, merged). Accept or Deny then finishes the
 * request, deletes its stored old address and resets to step 1. DisplayedPCC, SelectedContactId
 * and ActiveStep live in ViewState, so the steps work across postbacks.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.SqlClient;
using Renmenex.ContentUpdate;
using Renmenex.Contact.UI.Address.controls;
using Renmenex.Labelling;
using Renmenex.Contact.UI.Controls;

namespace Renmenex.Contact.UI.Address
{
    public class PendingContactMutations : System.Web.UI.Page
    {
        #region members
        /// <summary>
        /// Stays null when reading Identity.UILanguageId throws in Page_Load. MaskLanguage then
        /// falls back to language 0.
        /// </summary>
        private int? _maskLanguage;

        private int MaskLanguage
        {
            get { return _maskLanguage ?? 0; }
        }
        protected Renmenex.Labelling.Labelling CULabelling;
        protected Renmenex.Contact.Labelling LocRM;

        /// <summary>
        /// Filled from Identity.ContactId on each load. The user object is then loaded with 0 when
        /// it is null.
        /// </summary>
        private int? userID;

        /// <summary>
        /// The fixed denominator of the step indicator, matching the three ActiveStep values 1, 2
        /// and 3.
        /// </summary>
        private const int TotalSteps = 3;

        protected HtmlHead Head1;
        protected HtmlForm form1;
        protected HtmlGenericControl TitleLabel;
        protected TabBar BarWithTabs;
        protected Label LabelError;
        protected Label LabelMessage;
        protected Label LblStepIndicator;
        protected GridView GridViewContactMutationsToApprove;
        protected ObjectDataSource ObjectDSPendingContactMutations;
        protected HtmlGenericControl searchPart;
        protected HtmlGenericControl commentDisplayingPart;
        protected Label lblCommentaryOfSelectedRequest;
        protected TextBox tbCommentaryOfSelectedRequest;
        protected SearchAddressForMutation searchAddress;
        protected Button btnCancelLeftSide;
        protected HtmlGenericControl ComparisonTable;
        protected Literal LblPropertyName;
        protected Literal LblActiveContact;
        protected Literal LblRequestedChange;
        protected Literal LblValueToUse;
        protected CheckBox NotUseEmptyFields;
        protected Literal LblNotUseEmptyFields;
        protected Repeater RepeaterComparisonValues;
        protected Button btnContinueWithTheNextStep;
        protected Button btnDeny;
        protected Button btnCancel;
        protected Panel CategoriesCombinerPanel;
        protected Literal LblActiveContactCategories;
        protected Literal LblRequestedChangeCategories;
        protected Literal LblValueToUseCategories;
        protected CategoriesV3 CategoriesBefore;
        protected CategoriesV3 CategoriesInRequest;
        protected CategoriesV3 CategoriesToApply;
        protected Button btnAcceptCategories;
        protected Button btnGoBackToCompareContact;
        protected Button btnCancelCategories;

        #endregion

        #region properties
        /// <summary>
        /// Holds the change request under review between postbacks, set in step 2 and read in steps
        /// 3 and after. Because it is kept in ViewState, PendingContactChange must be serializable.
        /// The getter returns null before loadDataToCompare has run.
        /// </summary>
        public PendingContactChange DisplayedPCC
        {
            get { return ViewState["DisplayedPCC"] as PendingContactChange; }
            set { ViewState["DisplayedPCC"] = value; }
        }
        #endregion

        #region generated code

        /// <summary>
        /// Calls InitializeComponent before base.OnInit so the ContactChosen handler is attached
        /// before any postback events of the search control are raised.
        /// </summary>
        override protected void OnInit(EventArgs e)
        {
            //
            // CODEGEN: Dieser Aufruf ist für den ASP.NET Web Form-Designer erforderlich.
            //
            InitializeComponent();
            base.OnInit(e);
        }

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung. Der Inhalt der Methode darf
        /// nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.searchAddress.ContactChosen += new Renmenex.Contact.UI.Address.controls.SearchAddressForMutation.ContactChosenEventHandler(searchAddress_ContactChosen);
        }
        #endregion

        #region event handling

        /// <summary>
        /// Runs on every request, postbacks included, so the labels, tab bar and confirm script are
        /// rebuilt each time rather than taken from ViewState.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            // Clears both message labels first; a message set by a click handler therefore shows
            // only on the response to that click.
            HideMessageLabels();
            try
            {
                // Any failure here is ignored and MaskLanguage stays 0, so the labelling objects
                // below always get a language.
                _maskLanguage = Identity.UILanguageId;
            }
            catch { }

            CULabelling = new Renmenex.Labelling.Labelling(this.MaskLanguage);
            LocRM = new Renmenex.Contact.Labelling(this.MaskLanguage.ToString());

            Labelling();

            userID = Renmenex.ContentUpdate.Identity.ContactId;

            Renmenex.ContentUpdate.User user = new Renmenex.ContentUpdate.User();
            user.Load(userID.GetValueOrDefault(0));

            Address.AddressTabBar(BarWithTabs, CULabelling, Request.QueryString["ContactID"]);
            BarWithTabs.SetSelectedTabBasedOnCaption(CULabelling.getString("PendingContactMutationsLabel"));

            // The confirm dialog returns false when the user cancels, which stops the postback.
            // btnAcceptCategories_Click then runs only after the user confirms.
            btnAcceptCategories.OnClientClick = string.Format("return confirm('{0}')", this.ReallyAcceptChangesQuestion);
        }

        /// <summary>
        /// PreRender runs after the click handlers, so the indicator shows the step that a handler
        /// has just set.
        /// </summary>
        protected void Page_PreRender(object sender, EventArgs e)
        {
            LblStepIndicator.Text = this.TextForStepIndicator;
        }

        protected string ReallyAcceptChangesQuestion
        {
            get { return CULabelling.getString("ReallyAcceptChangesQuestion"); }
        }

        /// <summary>
        /// Sets the texts of all three steps on every load, whether or not those parts are visible.
        /// It also passes the UI language to the three category controls.
        /// </summary>
        private void Labelling()
        {
            btnCancelLeftSide.Text = CULabelling.getString("CancelButton");
            TitleLabel.InnerText = CULabelling.getString("UserManagementLabel");

            LblPropertyName.Text = CULabelling.getString("PropertyNameLabel");
            LblActiveContact.Text = CULabelling.getString("ActiveContactLabel");
            LblRequestedChange.Text = CULabelling.getString("RequestedChangeLabel");
            LblValueToUse.Text = CULabelling.getString("ValueToUseLabel");
            LblNotUseEmptyFields.Text = CULabelling.getString("DoNotUseEmptyValues");
            NotUseEmptyFields.ToolTip = LblNotUseEmptyFields.Text;

            LblActiveContactCategories.Text = CULabelling.getString("ActiveContactLabel");
            LblRequestedChangeCategories.Text = CULabelling.getString("RequestedChangeLabel");
            LblValueToUseCategories.Text = CULabelling.getString("ValueToUseLabel");
            btnDeny.Text = CULabelling.getString("DenyChanges");
            btnContinueWithTheNextStep.Text = CULabelling.getString("ContinueWithTheNextStep");
            btnCancel.Text = CULabelling.getString("CancelButton");
            btnAcceptCategories.Text = CULabelling.getString("AcceptChanges");
            btnGoBackToCompareContact.Text = CULabelling.getString("BackToReviewContact");
            btnCancelCategories.Text = CULabelling.getString("CancelButton");

            CategoriesBefore.FormLang = this.MaskLanguage;
            CategoriesInRequest.FormLang = this.MaskLanguage;
            CategoriesToApply.FormLang = this.MaskLanguage;
        }

        /// <summary>
        /// The comparison is built only when the search returned a contact and a grid row is still
        /// selected. The row's data key is used as the change request id. Otherwise the comparison
        /// and categories are hidden and the grid is shown again.
        /// </summary>
        protected void searchAddress_ContactChosen(object sender, SearchAddressForMutation.ContactChosenEventArgs e)
        {
            if (e.ContactId.HasValue && GridViewContactMutationsToApprove.SelectedDataKey != null)
            {
                loadDataToCompare((int)e.ContactId, (int)GridViewContactMutationsToApprove.SelectedDataKey.Value);

                DisplayComparison(true);
                return;
            }

            HideComparison();
        }

        private void HideMessageLabels()
        {
            LabelError.Visible = false;
            LabelMessage.Visible = false;
            LabelError.Text = "";
            LabelMessage.Text = "";
        }
        private void ShowErrorLabel(string errorText)
        {
            LabelError.Visible = true;
            LabelError.Text = errorText;
        }
        private void ShowMessageLabel(string messageText)
        {
            LabelMessage.Visible = true;
            LabelMessage.Text = messageText;
        }

        // befüllt verschiedene DropDowns mit Werten zur Auswahl.
        private bool FillDropDown(ref DropDownList ddl, string valueIdentifier)
        {
            bool externalValueSelected = true;

            ddl.DataValueField = "ID";

            switch (valueIdentifier)
            {
                case "CountryCode":
                    ddl.DataSource = new Countries(this.MaskLanguage, false);
                    ddl.DataTextField = "CountryName";
                    break;
                case "LanguageID":
                    Languages languages = new Languages();
                    languages.Load(0);
                    ddl.DataSource = languages;
                    ddl.DataTextField = "Name";
                    break;
                case "SalutationID":
                    ddl.DataSource = new Salutations(false, this.MaskLanguage);
                    ddl.DataTextField = "SalutationSingular";
                    break;
                case "SalutationLongID":
                    ddl.DataSource = new SalutationsLong(false, this.MaskLanguage);
                    ddl.DataTextField = "SalutationLongSingular";
                    break;
                case "TitleID":
                    ddl.DataSource = new Titles(this.MaskLanguage, false);
                    ddl.DataTextField = "Titlename";
                    break;
                case "PositionID":
                    ddl.DataSource = new Positions(this.MaskLanguage, false);
                    ddl.DataTextField = "Positionname";
                    break;
                case "JobID":
                    ddl.DataSource = new Jobs(this.MaskLanguage, false);
                    ddl.DataTextField = "Jobname";
                    break;
                case "BranchID":
                    ddl.DataSource = new Branches(this.MaskLanguage, false);
                    ddl.DataTextField = "Branchname";
                    break;
                case "EmployeeID":
                    ddl.DataSource = new EmployeeNumbers();
                    ddl.DataTextField = "Employees";
                    break;
                case "DepartementID":
                    ddl.DataSource = new Departments(this.MaskLanguage, false);
                    ddl.DataTextField = "DepartmentName";
                    break;
                case "SexID":
                    ddl.DataSource = new Sexes(this.MaskLanguage, false);
                    ddl.DataTextField = "SexName";
                    break;
                case "MaritalStatusID":
                    ddl.DataSource = new MaritalStates(this.MaskLanguage, false);
                    ddl.DataTextField = "MaritalStatusName";
                    break;
                case "MailFormatID":
                    ddl.DataSource = new MailFormats(false);
                    ddl.DataTextField = "MailFormatName";
                    break;
                case "ContactStatus":
                    ddl.DataSource = new ContactStates(this.MaskLanguage);
                    ddl.DataTextField = "ContactStatusName";
                    // Preselects the third entry. RepeaterComparisonValues_ItemDataBound later
                    // tries to select the requested value instead.
                    ddl.SelectedIndex = 2;
                    break;
                case "adrRegionID":
                    ddl.DataSource = new Regions(this.MaskLanguage, false);
                    ddl.DataTextField = "RegionName";
                    break;
                case "adrDistrictID":
                    ddl.DataSource = new Districts(this.MaskLanguage, false);
                    ddl.DataTextField = "DistrictName";
                    break;
                case "adrSupplementID1":
                    ddl.DataSource = new Supplements(this.MaskLanguage, false, 1);
                    ddl.DataTextField = "SupplementName";
                    break;
                case "adrSupplementID2":
                    ddl.DataSource = new Supplements(this.MaskLanguage, false, 2);
                    ddl.DataTextField = "SupplementName";
                    break;
                case "adrSupplementID3":
                    ddl.DataSource = new Supplements(this.MaskLanguage, false, 3);
                    ddl.DataTextField = "SupplementName";
                    break;
                case "adrSupplementID4":
                    ddl.DataSource = new Supplements(this.MaskLanguage, false, 4);
                    ddl.DataTextField = "SupplementName";
                    break;
                case "InvestorTypeID":
                    SqlDataReader InvDr = null;
                    // Unlike the other cases, this one reads rows straight from a query. The
                    // columns are aliased "id" and "text", so DataValueField is overwritten below.
                    string sSql = string.Format("Select InvestorType_Id as id, LTRIM(Rtrim(InvestorType)) as text "
                            + " From NL_InvestorType "
                            + " Where status = 1 AND fk_language_id = {0} "
                            + "  Order By InvestorType ASC", MaskLanguage);

                    InvDr = DB.ExecuteReader(sSql);

                    ddl.DataSource = InvDr;
                    ddl.DataTextField = "text";
                    ddl.DataValueField = "id";
                    break;
                default:
                    externalValueSelected = false;
                    break;
            }
            if (externalValueSelected)
            {
                ddl.DataBind();
                // DataBind has already read the whole reader into the list items, so it is closed
                // here. Any error while closing is ignored.
                if (ddl.DataSource is SqlDataReader)
                {
                    try
                    {
                        ((SqlDataReader)ddl.DataSource).Close();
                    }
                    catch (Exception ex)
                    { }
                }
            }

            return externalValueSelected;
        }

        /// <summary>
        /// Reads the edited values out of the repeater before switching panels; the panel switch
        /// hides the comparison table.
        /// </summary>
        protected void btnContinueWithTheNextStep_Click(object sender, EventArgs e)
        {
            UpdateValuesInDisplayedPCC();

            DisplayCategoriesPanel();
        }

        /// <summary>
        /// Categories are replaced, the old address is deleted and the page is reset only when
        /// SaveAcceptedMutatedContact returns true; a false result leaves the page on step 3 with
        /// no message. An exception at any point, including after the save has succeeded, shows
        /// only the failure message.
        /// </summary>
        protected void btnAcceptCategories_Click(object sender, EventArgs e)
        {
           
            try
            {
                if (DisplayedPCC.SaveAcceptedMutatedContact()) {
                    this.CategoriesBefore.SetCheckedStateOfCategoriesAndTopics();
                    this.CategoriesToApply.SetCheckedStateOfCategoriesAndTopics();

                    // Writes categories for SelectedContactId, passing the CategoriesAndTopics
                    // list of CategoriesBefore and the CAT mutation target.
                    this.CategoriesToApply.ReplaceCatTopicsOfContactWithThisCategoriesList(this.SelectedContactId, this.CategoriesBefore.CategoriesAndTopics, Renmenex.ContactMutation.MutationTarget.CAT);

                    // Must run before CleanUp, because it reads the grid's selected data key and
                    // CleanUp rebinds the grid.
                    DeleteTheSelectedOldAddress();

                    CleanUp();

                    ShowMessageLabel(CULabelling.getString("AcceptChangeSuccess"));
                }
            }
            catch(Exception ex)
            {
				ShowErrorLabel(CULabelling.getString("AcceptChangeFailed"));
            }
        }

        protected void btnDeny_Click(object sender, EventArgs e)
        {
            // A failed rejection leaves the grid selection, the old address and the current step
            // untouched, so the reviewer can try again.
            if(DisplayedPCC.RejectContactRequest()) {
                DeleteTheSelectedOldAddress();
                CleanUp();
                ShowMessageLabel(CULabelling.getString("DenyChangeSuccess"));
                return;
            }

            ShowErrorLabel(CULabelling.getString("DenyChangeFailed"));
        }

        /// <summary>
        /// Discards the review without changing the request; it stays in the grid after the rebind.
        /// </summary>
        protected void btnCancel_Click(object sender, EventArgs e)
        {
            CleanUp();
        }

        protected void btnGoBackToCompareContact_Click(object sender, EventArgs e)
        {
            DisplayComparison(false);
        }

        /// <summary>
        /// Returns -1 when no contact has been chosen yet; unboxing the missing ViewState entry
        /// throws, and the empty catch turns that into -1.
        /// </summary>
        private int SelectedContactId
        {
            get { 
                try
                {
                    return (int)this.ViewState["SelectedContactId"];
                }
                catch { }

                return -1;
            }
            set { this.ViewState["SelectedContactId"] = value; }
        }

        /// <summary>
        /// Step 3. The current categories are read for SelectedContactId, and the requested ones
        /// are built from the grid's selected request id (-1 if none). CategoriesToApply receives
        /// the current list combined with the requested one. The grid and search part are hidden so
        /// only the categories panel is left.
        /// </summary>
        protected void DisplayCategoriesPanel()
        {
            this.ActiveStep = 3;

            this.CategoriesCombinerPanel.Visible = true;
            this.ComparisonTable.Visible = false;

            GridViewContactMutationsToApprove.Visible = false;
            searchPart.Visible = false;

            this.CategoriesBefore.ContactId = this.SelectedContactId;
            this.CategoriesBefore.CreateCategoriesListWithCurrentValues();

            this.CategoriesInRequest.SetCategoriesList(new CategoriesList(this.MaskLanguage, 2, null, (GridViewContactMutationsToApprove.SelectedValue as int?).GetValueOrDefault(-1)));

            this.CategoriesToApply.SetCategoriesList(this.CategoriesBefore.CategoriesAndTopics.CombineWithOtherList(this.CategoriesInRequest.CategoriesAndTopics));
        }

        /// <summary>
        /// The stored old address is found by the same contact log id that keys the grid row. It is
        /// removed once the request is accepted or denied.
        /// </summary>
        private void DeleteTheSelectedOldAddress()
        {
            OldAddress oldAddress = new OldAddress();
            oldAddress.LoadByContactLogID((int)GridViewContactMutationsToApprove.SelectedDataKey.Value);

            oldAddress.Delete();
        }

        /// <summary>
        /// Texts are set at bind time from CULabelling because the grid's columns and templates
        /// carry no localized text of their own.
        /// </summary>
        protected void GridViewContactMutationsToApprove_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            switch (e.Row.RowType)
            {
                case DataControlRowType.Header:
                    // fill the column titles
                    try
                    {
                        // Starts at cell 1 because cell 0 holds the select link. Six titles are
                        // written; if the header has fewer cells the exception is swallowed and
                        // the remaining titles are skipped.
                        int cellCount = 1;
                        e.Row.Cells[cellCount++].Text = CULabelling.getString("LastNameLabel");
                        e.Row.Cells[cellCount++].Text = CULabelling.getString("FirstNameLabel");
                        e.Row.Cells[cellCount++].Text = CULabelling.getString("EmailLabel");
                        e.Row.Cells[cellCount++].Text = CULabelling.getString("PhoneLabel");
                        e.Row.Cells[cellCount++].Text = CULabelling.getString("CityLabel");
                        e.Row.Cells[cellCount++].Text = CULabelling.getString("ModifiedLabel");
                    }
                    catch { }
                    break;
                case DataControlRowType.DataRow:
                    try
                    {
                        (e.Row.Cells[0].Controls[0] as LinkButton).Text = CULabelling.getString("SelectLabel");
                    }
                    catch { }
                    break;
                case DataControlRowType.EmptyDataRow:
                    try
                    {
                        (e.Row.Cells[0].FindControl("NoChangesToApproveLabel") as Label).Text = CULabelling.getString("NoPendingChanges");
                    }
                    catch { }
                    break;
            }
        }

        /// <summary>
        /// A selection index of -1 hides the search part. Otherwise the selected key (-1 if it is
        /// not an int) is used as the contact history id.
        /// </summary>
        protected void GridViewContactMutationsToApprove_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (GridViewContactMutationsToApprove.SelectedIndex > -1)
            {
                loadDataIntoSearch((GridViewContactMutationsToApprove.SelectedValue as int?).GetValueOrDefault(-1));
            }
            else
            {
                searchPart.Visible = false;
            }
        }

        /// <summary>
        /// Stores both the change object and the contact id in ViewState; later steps use them and
        /// do not query the search control again.
        /// </summary>
        protected void loadDataToCompare(int contactId, int changeRequestId)
        {
            DisplayedPCC = new PendingContactChange(contactId, changeRequestId);            
            SelectedContactId = contactId;
        }

        /// <summary>
        /// The requested contact gives the username, and the stored old address gives the original
        /// search fields.
        /// </summary>
        protected void loadDataIntoSearch(int contactHistoryID)
        {
            Contact newRequestsContact = Contact.GetNewContactRequestFromContactHistory(contactHistoryID);

            OldAddress oAddress = new OldAddress();
            DisplaySearch(oAddress.LoadByContactLogID(contactHistoryID), newRequestsContact.Username);
        }

        /// <summary>
        /// The search part is shown even when no old address was found. In that case the search
        /// fields and the comment keep their previous contents.
        /// </summary>
        protected void DisplaySearch(Renmenex.Contact.IOldAddressData oAddress, string username)
        {
            this.searchPart.Visible = true;

            if (oAddress == null)
                return;

            searchAddress.SetFieldsToOriginalSearchValues(oAddress, username);
            
            DisplayComment(oAddress.comment);
        }

        /// <summary>
        /// An empty or null comment hides the comment area and clears its text box, so no comment
        /// from an earlier request stays on screen.
        /// </summary>
        protected void DisplayComment(string comment) {
            if (string.IsNullOrEmpty(comment))
            {
                commentDisplayingPart.Visible = false;
                tbCommentaryOfSelectedRequest.Text = "";
            }
            else
            {
                commentDisplayingPart.Visible = true;
                tbCommentaryOfSelectedRequest.Text = comment;
            }
        }

        /// <summary>
        /// Step 2. The repeater is rebound only when rebindData is true, that is, when coming from
        /// the search. The back button from step 3 passes false, so the values the reviewer edited,
        /// kept in the repeater's ViewState, survive.
        /// </summary>
        protected void DisplayComparison(bool rebindData = false)
        {
            ActiveStep = 2;

            searchPart.Visible = true;
            ComparisonTable.Visible = true;
            CategoriesCombinerPanel.Visible = false;
            GridViewContactMutationsToApprove.Visible = false;

            if (rebindData)
            {
                RepeaterComparisonValues.DataSource = DisplayedPCC.ValueList;
                RepeaterComparisonValues.DataBind();

                // Always passes true, so on first display an empty requested value is replaced by
                // the current contact's value, whatever the NotUseEmptyFields checkbox shows.
                this.UpdateEmptyValuesInGrid(true);
            }
        }

        /// <summary>
        /// Leaves searchPart as it is, so the search stays open for another try.
        /// </summary>
        protected void HideComparison()
        {
            ComparisonTable.Visible = false;
            CategoriesCombinerPanel.Visible = false;
            GridViewContactMutationsToApprove.Visible = true;
        }

        /// <summary>
        /// Each row gets a hidden key, a localized caption, two read-only columns (current and
        /// requested value) and one editable control chosen by the value's ControlType.
        /// </summary>
        protected void RepeaterComparisonValues_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            if (e.Item.ItemType == ListItemType.AlternatingItem || e.Item.ItemType == ListItemType.Item)
            {
                PendingContactChange.PendingContactChangeValue value = (PendingContactChange.PendingContactChangeValue)e.Item.DataItem;

                Label labelDescription = (Label)e.Item.FindControl("Label");
                TextBox textBox = (TextBox)e.Item.FindControl("TextBoxInComparisonValues");
                CheckBox toggleBox = (CheckBox)e.Item.FindControl("CheckBoxInComparisonValues");
                DropDownList dropDown = (DropDownList)e.Item.FindControl("DropDownListInComparisonValues");


                Label labelForChangeRequestValue = e.Item.FindControl("LabelForChangeRequestValue") as Label;
                Label labelForOriginalValue = e.Item.FindControl("LabelForOriginalValue") as Label;

                CheckBox checkboxForChangeRequestValue = e.Item.FindControl("CheckboxForChangeRequestValue") as CheckBox;
                CheckBox checkboxForOriginalValue = e.Item.FindControl("CheckboxForOriginalValue") as CheckBox;

                HiddenField hfLabelIdentifier = e.Item.FindControl("ItemIdentifier") as HiddenField;
                // The label identifier is what UpdateValuesInDisplayedPCC uses to match this row
                // back to its entry in DisplayedPCC.ValueList.
                hfLabelIdentifier.Value = value.valueInformation.LabelIdentifier;

                labelDescription.Text = LocRM.GetString(value.valueInformation.LabelIdentifier);

                // The single & evaluates both sides, so FillDropDown runs and binds the dropdown
                // for every row. If it returns false for a DropDown row, none of the later
                // branches match and the row shows no editable control.
                if (value.valueInformation.ControlType == PendingContactChange.ControlTypeToEdit.DropDown & FillDropDown(ref dropDown, value.valueInformation.LabelIdentifier))
                {
                    dropDown.Visible = true;
                    try
                    {
                        // ToString on a null value throws, and the catch then leaves the
                        // current-value label empty. An empty label is what
                        // UpdateEmptyValuesInGrid treats as "no value".
                        ListItem listItemToSearch = dropDown.Items.FindByValue(value.valueNLContact.ToString());

                        if (listItemToSearch != null)
                        {
                            labelForOriginalValue.Text = listItemToSearch.Text;
                        }
                    }
                    catch (Exception ex)
                    { }
                    try
                    {
                        ListItem listItemToSearch = dropDown.Items.FindByValue(value.valueChangeRequest.ToString());

                        if (listItemToSearch != null)
                        {
                            labelForChangeRequestValue.Text = listItemToSearch.Text;
                        }
                    }
                    catch (Exception ex)
                    { }
                    try
                    {
                        // Setting SelectedValue to a value that is not in the list throws
                        // ArgumentOutOfRangeException. The exception is swallowed and the dropdown
                        // keeps its default selection.
                        dropDown.SelectedValue = value.valueChangeRequest.ToString();
                    }
                    catch (Exception ex)
                    { }
                }
                else if (value.valueInformation.ControlType == PendingContactChange.ControlTypeToEdit.Checkbox)
                {
                    toggleBox.Visible = true;
                    try
                    {
                        // Convert.ToBoolean returns false for null and true for an int 1 or the
                        // string "True", but throws FormatException for the string "1". In that
                        // case the box is left unchecked.
                        toggleBox.Checked = Convert.ToBoolean(value.valueChangeRequest);
                    }
                    catch (Exception ex)
                    {
                        toggleBox.Checked = false;
                    }

                    // For yes/no fields the two read-only columns show check boxes instead of text
                    // labels.
                    labelForOriginalValue.Visible = false;
                    labelForChangeRequestValue.Visible = false;

                    checkboxForOriginalValue.Visible = true;
                    checkboxForChangeRequestValue.Visible = true;

                    try
                    {
                        checkboxForOriginalValue.Checked = Convert.ToBoolean(value.valueNLContact);
                    }
                    catch (Exception ex)
                    {
                        checkboxForOriginalValue.Checked = false;
                    }
                    try
                    {
                        checkboxForChangeRequestValue.Checked = Convert.ToBoolean(value.valueChangeRequest);
                    }
                    catch (Exception ex)
                    {
                        checkboxForChangeRequestValue.Checked = false;
                    }
                }
                else if (value.valueInformation.ControlType == PendingContactChange.ControlTypeToEdit.Textbox)
                {
                    // The editable text box starts with the requested value. Both read-only labels
                    // show the raw values as text.
                    try
                    {
                        textBox.Visible = true;
                        textBox.Text = value.valueChangeRequest.ToString();
                        labelForOriginalValue.Text = value.valueNLContact.ToString();
                        labelForChangeRequestValue.Text = value.valueChangeRequest.ToString();
                    }
                    catch (Exception ex)
                    { }
                }
                else if (value.valueInformation.ControlType == PendingContactChange.ControlTypeToEdit.NotEditable)
                {
                    try
                    {
                        labelForOriginalValue.Text = value.valueNLContact.ToString();
                        labelForChangeRequestValue.Text = value.valueChangeRequest.ToString();
                    }
                    catch (Exception ex)
                    { }
                }
            }
        }

        /// <summary>
        /// Back to step 1. Rebinding the grid re-reads its data source, so a request that has been
        /// handled drops out of the list. Every step-2 and step-3 panel is hidden.
        /// </summary>
        protected void CleanUp()
        {
            ActiveStep = 1;

            GridViewContactMutationsToApprove.DataBind();
            GridViewContactMutationsToApprove.Visible = true;
            searchPart.Visible = false;
            ComparisonTable.Visible = false;
            CategoriesCombinerPanel.Visible = false;
        }

        /// <summary>
        /// Copies each row's edited control value into the matching ValueList entry's valueToUse: a
        /// bool for check boxes, the selected value string for dropdowns, and the text for text
        /// boxes. A row whose identifier matches no entry makes Find return null; the exception
        /// that follows is swallowed and that row is skipped.
        /// </summary>
        protected void UpdateValuesInDisplayedPCC()
        {
            foreach (RepeaterItem rItem in RepeaterComparisonValues.Items)
            {
                if (rItem.ItemType == ListItemType.AlternatingItem || rItem.ItemType == ListItemType.Item)
                {
                    PendingContactChange.PendingContactChangeValue entity = null;

                    TextBox textBox = (TextBox)rItem.FindControl("TextBoxInComparisonValues");
                    CheckBox toggleBox = (CheckBox)rItem.FindControl("CheckBoxInComparisonValues");
                    DropDownList dropDown = (DropDownList)rItem.FindControl("DropDownListInComparisonValues");

                    HiddenField hfLabelIdentifier = rItem.FindControl("ItemIdentifier") as HiddenField;
                    try
                    {
                        entity = DisplayedPCC.ValueList.Find(x => x.valueInformation.LabelIdentifier == hfLabelIdentifier.Value);

                        switch (entity.valueInformation.ControlType)
                        {
                            case PendingContactChange.ControlTypeToEdit.Checkbox:
                                entity.valueToUse = toggleBox.Checked;
                                break;
                            case PendingContactChange.ControlTypeToEdit.DropDown:
                                entity.valueToUse = dropDown.SelectedValue;
                                break;
                            case PendingContactChange.ControlTypeToEdit.Textbox:
                                entity.valueToUse = textBox.Text;
                                break;
                            case PendingContactChange.ControlTypeToEdit.NotEditable:
                                break;
                            default:
                                break;
                        }
                    }
                    catch
                    { }
                }
            }
        }


        /// <summary>
        /// Reapplies the empty-field rule with the box's new state. This needs AutoPostBack on the
        /// checkbox, or the change only takes effect on the next postback.
        /// </summary>
        protected void NotUseEmptyFields_CheckedChanged(object sender, EventArgs e)
        {
            UpdateEmptyValuesInGrid(this.NotUseEmptyFields.Checked);
        }

        /// <summary>
        /// Touches only rows where the requested value is empty and the current value is not. For
        /// example, current "Smith" and requested "" gives "Smith" when notUseEmptyFields is true,
        /// and "" when it is false. Rows with a requested value keep whatever the reviewer entered.
        /// </summary>
        protected void UpdateEmptyValuesInGrid(bool notUseEmptyFields)
        {
            foreach (RepeaterItem rItem in RepeaterComparisonValues.Items)
            {
                if (rItem.ItemType == ListItemType.AlternatingItem || rItem.ItemType == ListItemType.Item)
                {
                    TextBox textBox = (TextBox)rItem.FindControl("TextBoxInComparisonValues");
                    CheckBox toggleBox = (CheckBox)rItem.FindControl("CheckBoxInComparisonValues");
                    DropDownList dropDown = (DropDownList)rItem.FindControl("DropDownListInComparisonValues");

                    Label labelForChangeRequestValue = rItem.FindControl("LabelForChangeRequestValue") as Label;
                    Label labelForOriginalValue = rItem.FindControl("LabelForOriginalValue") as Label;

                    CheckBox checkboxForChangeRequestValue = rItem.FindControl("CheckboxForChangeRequestValue") as CheckBox;
                    CheckBox checkboxForOriginalValue = rItem.FindControl("CheckboxForOriginalValue") as CheckBox;
                    
                    // A row shows only one editable control, so the branches are checked in order:
                    // dropdown, then check box, then text box. For dropdowns the entry is found by
                    // its visible text.
                    if (dropDown.Visible)
                    {
                        if (string.IsNullOrEmpty(labelForChangeRequestValue.Text) && !string.IsNullOrEmpty(labelForOriginalValue.Text))
                        {
                            ListItem itemToSelect = notUseEmptyFields ? dropDown.Items.FindByText(labelForOriginalValue.Text) : dropDown.Items.FindByText(labelForChangeRequestValue.Text);
                            if (itemToSelect != null)
                            {
                                dropDown.SelectedValue = itemToSelect.Value;
                            }
                        }
                    }
                    else if (toggleBox.Visible)
                    {
                        // For check boxes, "empty" means unchecked: only a row whose current value
                        // is checked and whose requested value is unchecked is changed.
                        if (!checkboxForChangeRequestValue.Checked && checkboxForOriginalValue.Checked)
                        {
                            toggleBox.Checked = notUseEmptyFields ? checkboxForOriginalValue.Checked : checkboxForChangeRequestValue.Checked;
                        }
                    }
                    else if (textBox.Visible)
                    {
                        if (string.IsNullOrEmpty(labelForChangeRequestValue.Text) && !string.IsNullOrEmpty(labelForOriginalValue.Text))
                        {
                            textBox.Text = notUseEmptyFields ? labelForOriginalValue.Text : labelForChangeRequestValue.Text;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Defaults to 1 when ViewState has no entry; unboxing null throws and the catch returns 1.
        /// </summary>
        private int ActiveStep
        {
            get
            {
                var stepValue = this.ViewState["ActiveStep"];
                
                try { return (int)stepValue; }
                catch (Exception ex) { return 1; }
            }
            set { ViewState["ActiveStep"] = value; }
        }

        /// <summary>
        /// Example: ActiveStep 2 gives "Step 2/3: " followed by the check-and-correct-contact text.
        /// Any value other than 2 or 3 uses the step-1 description.
        /// </summary>
        private string TextForStepIndicator
        {
            get
            {
                var stepWord = this.CULabelling.getString("Step");
                var stepDescription = "";

                switch (ActiveStep)
                {
                    case 2:
                        stepDescription = this.CULabelling.getString("StepDescription_CheckAndCorrectContact");
                        break;
                    case 3:
                        stepDescription = this.CULabelling.getString("StepDescription_CheckAndCorrectCategories");
                        break;
                    default:
                        stepDescription = this.CULabelling.getString("StepDescription_SelectChangeToCheckAndFindContact");
                        break;
                }

                return string.Format("{0} {1}/{2}: {3}", stepWord, ActiveStep, TotalSteps, stepDescription);
            }
        }
        #endregion
    }
}
