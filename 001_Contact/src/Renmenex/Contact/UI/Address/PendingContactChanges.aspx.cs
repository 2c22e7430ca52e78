/*
 * Runs a review wizard for pending contact change requests. In step 1 the user picks a row from a
 * grid whose data keys hold a contact ID and a change request ID. That loads a
 * PendingContactChange into ViewState and shows a repeater comparing the active value, the
 * requested value and an editable value to use (step 2). When the
 * CheckCategoriesOnPendingContactChanges setting is on, a third step merges current and requested
 * categories before approval. DisplayedPCC, ActiveStep and SkipChangingTheContact live in
 * ViewState and carry the wizard between postbacks. UpdateValuesInDisplayedPCC must copy the
 * edited values into DisplayedPCC before anything is saved, and CleanUp returns to step 1.
 */
using Renmenex.Contact.UI.Controls;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Renmenex.ContentUpdate;
using System.Data.OleDb;
using Renmenex.Contact;
using Renmenex.Contact.UI.Address.controls;

namespace Renmenex.Contact.UI.Address
{
    public partial class PendingContactChanges : System.Web.UI.Page
    {
        /// <summary>
        /// Stays null when reading the UI language throws in Page_Load; MaskLanguage then falls
        /// back to 0.
        /// </summary>
        int? _maskLanguage;
        /// <summary>
        /// Rebuilt on every request in Page_Load, so it is never null in event handlers, which run
        /// after Page_Load; supplies page captions, button texts and messages.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// Gives the localized field names shown in each comparison row, looked up by the row's
        /// LabelIdentifier.
        /// </summary>
        protected Labelling LocRM;
        /// <summary>
        /// Contact ID of the logged-in identity; Page_Load passes it to User.Load, with 0 when it
        /// is null.
        /// </summary>
        private int? userID;

        /// <summary>
        /// Language ID passed to every labelling object, list control and lookup list on the page;
        /// 0 when the identity lookup failed.
        /// </summary>
        private int MaskLanguage
        {
            get
            {
                return _maskLanguage.GetValueOrDefault(0);
            }
        }

        /// <summary>
        /// Kept in ViewState so the loaded change request survives the postbacks between steps,
        /// which means the object must be serializable. It is null until a grid row is selected,
        /// and the approve and deny handlers read it without a null check. Within one request the
        /// getter returns the same instance the setter stored, so changes made to it are saved with
        /// the view state.
        /// </summary>
        public PendingContactChange DisplayedPCC
        {
            get { return ViewState["DisplayedPCC"] as PendingContactChange; }
            set { ViewState["DisplayedPCC"] = value; }
        }

        /// <summary>
        /// Runs on every request, postbacks included, before any click handler. Hiding the message
        /// labels first ensures only messages set by the current event are shown.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            HideMessageLabels();

            // Any failure reading the identity's UI language is swallowed, leaving _maskLanguage
            // null and the page in language 0.
            try
            {
                _maskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            }
            catch { }

            // Both labelling objects must exist before Labelling() and the event handlers use
            // them.
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            LocRM = new Labelling(MaskLanguage.ToString());

            Labelling();

            //Getting the user id from the last login
            userID = Renmenex.ContentUpdate.Identity.ContactId;
            User user = new User();
            user.Load(userID.GetValueOrDefault(0));

            // The tab bar is built for the contact given in the ContactID query string, which is
            // separate from the contact selected in the grid.
            Address.AddressTabBar(BarWithTabs, CULabelling, Request.QueryString["ContactID"]);

            // Show this tab as selected
            BarWithTabs.SetSelectedTabBasedOnCaption(CULabelling.getString("PendingChangesLabel"));

            // The confirm prompt goes on whichever button actually finalizes. With categories
            // enabled that is btnAcceptCategories; otherwise btnContinueWithTheNextStep approves
            // directly, because ApproveTheChanges is called from its handler.
            if (ApproveCategories)
            {
                btnAcceptCategories.OnClientClick = string.Format("return confirm('{0}')", ReallyAcceptChangesQuestion);
            }
            else
            {
                btnContinueWithTheNextStep.OnClientClick = string.Format("return confirm('{0}')", ReallyAcceptChangesQuestion);
            }

        }

        /// <summary>
        /// PreRender runs after the click handlers, so the indicator reflects the ActiveStep set
        /// during this request.
        /// </summary>
        protected void Page_PreRender(object sender, EventArgs e)
        {
            LblStepIndicator.Text = TextForStepIndicator;
        }

        /// <summary>
        /// The text is cleared as well as hidden so that an old message cannot reappear when only
        /// Visible is switched back on.
        /// </summary>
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

        protected string ReallyAcceptChangesQuestion
        {
            get { return CULabelling.getString("ReallyAcceptChangesQuestion"); }
        }

        private void Labelling()
        {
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
            // The same button reads "continue" when a categories step follows and "accept" when it
            // approves directly.
            btnContinueWithTheNextStep.Text = CULabelling.getString(ApproveCategories ? "ContinueWithTheNextStep" : "AcceptChanges");
            btnCancel.Text = CULabelling.getString("CancelButton");
            btnSkipToTheNextStep.Text = CULabelling.getString("SkipThisStep");

            btnAcceptCategories.Text = CULabelling.getString("AcceptChanges");
            btnGoBackToCompareContact.Text = CULabelling.getString("BackToReviewContact");
            btnCancelCategories.Text = CULabelling.getString("CancelButton");

            // The three category lists show their captions in the page's language.
            CategoriesBefore.FormLang = MaskLanguage;
            CategoriesInRequest.FormLang = MaskLanguage;
            CategoriesToApply.FormLang = MaskLanguage;
        }

        /// <summary>
        /// A value of -1 means no row is selected or its key is not an Int32, so both detail panels
        /// are hidden.
        /// </summary>
        protected void GridViewContactsWithPendingChanges_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (SelectedContactId != -1)
            {
                // Reloads the request from its two keys and rebinds the comparison rows,
                // discarding any earlier edits.
                loadDataToCompare(SelectedContactId, SelectedChangeRequestId);
                DisplayComparison(true);
            }
            else
            {
                ComparisonTable.Visible = false;
                CategoriesCombinerPanel.Visible = false;
            }
        }

        /// <summary>
        /// Reads the first data key of the selected row. The "as Int32?" cast yields null for any
        /// other type, for example a long, and that becomes -1. The value is also used in later
        /// steps, after the grid has been hidden.
        /// </summary>
        private Int32 SelectedContactId
        {
            get
            {
                if (GridViewContactsWithPendingChanges.SelectedIndex > -1)
                {
                    return (GridViewContactsWithPendingChanges.SelectedDataKey.Values[0] as Int32?).GetValueOrDefault(-1);
                }
                else
                {
                    return -1;
                }
            }
        }

        /// <summary>
        /// Same as SelectedContactId but for the second data key, the change request ID.
        /// </summary>
        private Int32 SelectedChangeRequestId
        {
            get
            {
                if (GridViewContactsWithPendingChanges.SelectedIndex > -1)
                {
                    return (GridViewContactsWithPendingChanges.SelectedDataKey.Values[1] as Int32?).GetValueOrDefault(-1);
                }
                else
                {
                    return -1;
                }
            }
        }

        /// <summary>
        /// Replaces any previously displayed request with a fresh instance. Because that instance
        /// is the one held in ViewState, the load done through the getter is persisted too.
        /// </summary>
        protected void loadDataToCompare(Int32 contactID, Int32 changeRequestId)
        {
            DisplayedPCC = new PendingContactChange();
            DisplayedPCC.LoadPendingContactChange(contactID, changeRequestId);
        }

        /// <summary>
        /// Pass rebindData false when coming back from the categories step, so the repeater keeps
        /// the user's edits from its own view state. When rebinding, the empty-value rule is
        /// applied with true whatever the NotUseEmptyFields checkbox shows.
        /// </summary>
        protected void DisplayComparison(bool rebindData = false)
        {
            ActiveStep = 2;

            ComparisonTable.Visible = true;
            CategoriesCombinerPanel.Visible = false;
            GridViewContactsWithPendingChanges.Visible = false;

            if (rebindData)
            {
                RepeaterComparisonValues.DataSource = DisplayedPCC.GetDifferentListValues();
                RepeaterComparisonValues.DataBind();
                UpdateEmptyValuesInGrid(true);
            }

            // The skip button appears only when a categories step exists to skip to.
            btnSkipToTheNextStep.Visible = ApproveCategories;
        }

        /// <summary>
        /// Shows step 3 and hides both the grid and the comparison.
        /// </summary>
        protected void DisplayCategoriesPanel()
        {
            ActiveStep = 3;

            CategoriesCombinerPanel.Visible = true;
            ComparisonTable.Visible = false;
            GridViewContactsWithPendingChanges.Visible = false;
            
            LoadCategoriesIntoLists();
        }

        /// <summary>
        /// Order matters. CategoriesBefore must first be filled with the contact's current
        /// categories, and CategoriesInRequest with the contact's latest category history, before
        /// CombineWithOtherList merges the two into the list to apply.
        /// </summary>
        private void LoadCategoriesIntoLists()
        {
            
            CategoriesBefore.ContactId = SelectedContactId;
            CategoriesBefore.CreateCategoriesListWithCurrentValues();
            CategoriesInRequest.SetCategoriesList(new CategoriesList(MaskLanguage, 2, null, Contact.GetLatestCategoryHistoryID(SelectedContactId)));
            CategoriesToApply.SetCategoriesList(CategoriesBefore.CategoriesAndTopics.CombineWithOtherList(CategoriesInRequest.CategoriesAndTopics));
        }

        /// <summary>
        /// Called once per repeater row during rebinding. It shows the matching input control for
        /// the field's ControlType and fills the original and requested labels. It also stores
        /// LabelIdentifier in a hidden field, which is how UpdateValuesInDisplayedPCC maps a row
        /// back to its entry in ValueList on a later postback.
        /// </summary>
        protected void RepeaterComparisonValues_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            if (e.Item.ItemType == ListItemType.AlternatingItem || e.Item.ItemType == ListItemType.Item)
            {
                PendingContactChange.PendingContactChangeValue changeValue = (PendingContactChange.PendingContactChangeValue)e.Item.DataItem;

                Label label = (Label)e.Item.FindControl("Label");
                TextBox textBoxInComparisonValues = (TextBox)e.Item.FindControl("TextBoxInComparisonValues");
                CheckBox checkBoxInComparisonValues = (CheckBox)e.Item.FindControl("CheckBoxInComparisonValues");
                DropDownList dropDownListInComparisonValues = (DropDownList)e.Item.FindControl("DropDownListInComparisonValues");

                Label labelForChangeRequestValue = (Label)e.Item.FindControl("LabelForChangeRequestValue");
                Label labelForOriginalValue = (Label)e.Item.FindControl("LabelForOriginalValue");

                CheckBox checkboxForChangeRequestValue = (CheckBox)e.Item.FindControl("CheckboxForChangeRequestValue");
                CheckBox checkboxForOriginalValue = (CheckBox)e.Item.FindControl("CheckboxForOriginalValue");

                HiddenField ItemIdentifier = (HiddenField)e.Item.FindControl("ItemIdentifier");
                ItemIdentifier.Value = changeValue.valueInformation.LabelIdentifier;

                label.Text = LocRM.GetString(changeValue.valueInformation.LabelIdentifier);

                // Because & does not short-circuit, FillDropDown runs for every row, whatever its
                // control type. A DropDown field whose identifier FillDropDown does not know
                // matches none of the later branches and gets no input control.
                if (changeValue.valueInformation.ControlType == PendingContactChange.ControlTypeToEdit.DropDown
                    & FillDropDown(ref dropDownListInComparisonValues, changeValue.valueInformation.LabelIdentifier))
                {
                    dropDownListInComparisonValues.Visible = true;

                    // Both values are displayed as the text of the list item carrying that value,
                    // HTML-encoded. If no item matches, the label stays empty, which
                    // UpdateEmptyValuesInGrid later reads as "no value".
                    try
                    {
                        ListItem itemByValue = dropDownListInComparisonValues.Items.FindByValue(changeValue.valueNLContact.ToString());
                        if (itemByValue != null)
                        {
                            labelForOriginalValue.Text = HttpUtility.HtmlEncode(itemByValue.Text);
                        }
                    }
                    catch (Exception)
                    {
                    }
                    try
                    {
                        ListItem itemByValue = dropDownListInComparisonValues.Items.FindByValue(changeValue.valueChangeRequest.ToString());
                        if (itemByValue != null)
                        {
                            labelForChangeRequestValue.Text = HttpUtility.HtmlEncode(itemByValue.Text);
                        }
                    }
                    catch (Exception)
                    {
                    }
                    try
                    {
                        // The value to use starts as the requested value. The SelectedValue setter
                        // throws when no item has that value, and the catch then leaves the list's
                        // default selection.
                        dropDownListInComparisonValues.SelectedValue = changeValue.valueChangeRequest.ToString();
                    }
                    catch (Exception)
                    {
                    }
                }
                else if (changeValue.valueInformation.ControlType == PendingContactChange.ControlTypeToEdit.Checkbox)
                {
                    // Convert.ToBoolean gives true for a boolean true or the int 1, false for
                    // null, and throws for a string such as "1". Every such throw is turned into
                    // unchecked here.
                    checkBoxInComparisonValues.Visible = true;
                    try
                    {
                        checkBoxInComparisonValues.Checked = Convert.ToBoolean(changeValue.valueChangeRequest);
                    }
                    catch (Exception)
                    {
                        checkBoxInComparisonValues.Checked = false;
                    }

                    // Checkbox fields compare values with the two read-only checkboxes instead of
                    // the text labels.
                    labelForOriginalValue.Visible = false;
                    labelForChangeRequestValue.Visible = false;

                    checkboxForOriginalValue.Visible = true;
                    checkboxForChangeRequestValue.Visible = true;

                    try
                    {
                        checkboxForOriginalValue.Checked = Convert.ToBoolean(changeValue.valueNLContact);
                    }
                    catch (Exception)
                    {
                        checkboxForOriginalValue.Checked = false;
                    }

                    try
                    {
                        checkboxForChangeRequestValue.Checked = Convert.ToBoolean(changeValue.valueChangeRequest);
                    }
                    catch (Exception)
                    {
                        checkboxForChangeRequestValue.Checked = false;
                    }
                }
                else if (changeValue.valueInformation.ControlType == PendingContactChange.ControlTypeToEdit.Textbox)
                {
                    // If either value is null, ToString throws after the textbox has been made
                    // visible. The textbox and the labels not yet set then stay empty.
                    try
                    {
                        textBoxInComparisonValues.Visible = true;
                        textBoxInComparisonValues.Text = changeValue.valueChangeRequest.ToString();
                        labelForOriginalValue.Text = HttpUtility.HtmlEncode(changeValue.valueNLContact.ToString());
                        labelForChangeRequestValue.Text = HttpUtility.HtmlEncode(changeValue.valueChangeRequest.ToString());
                    }
                    catch (Exception)
                    {
                    }
                }
                else if (changeValue.valueInformation.ControlType == PendingContactChange.ControlTypeToEdit.NotEditable)
                {
                    //Nur Anzeige
                    try
                    {
                        labelForOriginalValue.Text = HttpUtility.HtmlEncode(changeValue.valueNLContact.ToString());
                        labelForChangeRequestValue.Text = HttpUtility.HtmlEncode(changeValue.valueChangeRequest.ToString());
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }

        /// <summary>
        /// Binds the list for a field identifier and returns false, without binding, when the
        /// identifier is not one of the known cases. The value field defaults to "ID"; only the
        /// investor type query overrides it with its own "id" column.
        /// </summary>
        private bool FillDropDown(ref DropDownList ddl, string valueIdentifier)
        {
            bool retValue = true;

            ddl.DataValueField = "ID";

            switch (valueIdentifier)
            {
                case "CountryCode":
                    ddl.DataSource = new Countries(MaskLanguage, false);
                    ddl.DataTextField = "CountryName";
                    break;
                case "LanguageID":
                    Languages languages = new Languages();
                    languages.Load(0);
                    ddl.DataSource = languages;
                    ddl.DataTextField = "Name";
                    break;
                case "SalutationID":
                    ddl.DataSource = new Salutations(false, MaskLanguage);
                    ddl.DataTextField = "SalutationSingular";
                    break;
                case "SalutationLongID":
                    ddl.DataSource = new SalutationsLong(false, MaskLanguage);
                    ddl.DataTextField = "SalutationLongSingular";
                    break;
                case "TitleID":
                    ddl.DataSource = new Titles(MaskLanguage, false);
                    ddl.DataTextField = "Titlename";
                    break;
                case "PositionID":
                    ddl.DataSource = new Positions(MaskLanguage, false);
                    ddl.DataTextField = "Positionname";
                    break;
                case "JobID":
                    ddl.DataSource = new Jobs(MaskLanguage, false);
                    ddl.DataTextField = "Jobname";
                    break;
                case "BranchID":
                    ddl.DataSource = new Branches(MaskLanguage, false);
                    ddl.DataTextField = "Branchname";
                    break;
                case "EmployeeID":
                    ddl.DataSource = new EmployeeNumbers();
                    ddl.DataTextField = "Employees";
                    break;
                case "DepartementID":
                    ddl.DataSource = new Departments(MaskLanguage, false);
                    ddl.DataTextField = "DepartmentName";
                    break;
                case "SexID":
                    ddl.DataSource = new Sexes(MaskLanguage, false);
                    ddl.DataTextField = "SexName";
                    break;
                case "MaritalStatusID":
                    ddl.DataSource = new MaritalStates(MaskLanguage, false);
                    ddl.DataTextField = "MaritalStatusName";
                    break;
                case "MailFormatID":
                    ddl.DataSource = new MailFormats(false);
                    ddl.DataTextField = "MailFormatName";
                    break;
                case "ContactStatus":
                    ddl.DataSource = new ContactStates(MaskLanguage);
                    ddl.DataTextField = "ContactStatusName";
                    // Any selection made here is replaced when ItemDataBound successfully sets
                    // SelectedValue to the requested value.
                    ddl.SelectedIndex = 2;
                    break;
                case "adrRegionID":
                    ddl.DataSource = new Regions(MaskLanguage, false);
                    ddl.DataTextField = "RegionName";
                    break;
                case "adrDistrictID":
                    ddl.DataSource = new Districts(MaskLanguage, false);
                    ddl.DataTextField = "DistrictName";
                    break;
                case "adrSupplementID1":
                    ddl.DataSource = new Supplements(MaskLanguage, false, 1);
                    ddl.DataTextField = "SupplementName";
                    break;
                case "adrSupplementID2":
                    ddl.DataSource = new Supplements(MaskLanguage, false, 2);
                    ddl.DataTextField = "SupplementName";
                    break;
                case "adrSupplementID3":
                    ddl.DataSource = new Supplements(MaskLanguage, false, 3);
                    ddl.DataTextField = "SupplementName";
                    break;
                case "adrSupplementID4":
                    ddl.DataSource = new Supplements(MaskLanguage, false, 4);
                    ddl.DataTextField = "SupplementName";
                    break;
                case "InvestorTypeID":
                    SqlDataReader investorType = null;
                    // The query embeds the integer language ID through string.Format and lists
                    // only entries with status 1, sorted by name.
                    string query =
                      string.Format("Select InvestorType_Id as id, LTRIM(Rtrim(InvestorType)) as text " +
                      " From NL_InvestorType " +
                      " Where status = 1 AND fk_language_id = {0} " +
                      "  Order By InvestorType ASC", MaskLanguage);

                    investorType = DB.ExecuteReader(query);
                    ddl.DataSource = investorType;
                    ddl.DataTextField = "text";
                    ddl.DataValueField = "id";

                    break;
                default:
                    retValue = false;
                    break;
            }

            if (retValue)
            {
                // DataBind reads the source immediately, so a data reader can be closed right
                // afterwards.
                ddl.DataBind();

                try
                {
                    // Only the investor type source is a reader; errors while closing it are
                    // ignored.
                    if (ddl.DataSource is SqlDataReader)
                        ((SqlDataReader)ddl.DataSource).Close();
                }
                catch (Exception)
                {
                }
            }
            return retValue;
        }

        /// <summary>
        /// Sets the flag so that ApproveTheChanges later denies the contact change instead of
        /// saving it, while still applying the categories.
        /// </summary>
        protected void btnSkipToTheNextStep_Click(object sender, EventArgs e)
        {
            LoadCategoriesIntoLists();
            DisplayCategoriesPanel();
            SkipChangingTheContact = true;
        }

        protected void btnContinueWithTheNextStep_Click(object sender, EventArgs e)
        {
            // Must run first so that DisplayedPCC holds the user's choices. Being in ViewState,
            // they survive until btnAcceptCategories posts back in step 3.
            UpdateValuesInDisplayedPCC();

            if (ApproveCategories)
            {
                LoadCategoriesIntoLists();
                DisplayCategoriesPanel();
            }
            else
            {
                ApproveTheChanges();
            }
        }

        /// <summary>
        /// Final button of the three-step path; the edited values were already copied in by the
        /// continue button.
        /// </summary>
        protected void btnAcceptCategories_Click(object sender, EventArgs e)
        {
            ApproveTheChanges();
        }

        /// <summary>
        /// Without the skip flag, the request is saved first, and categories are applied and the
        /// wizard reset only when saving succeeds. On failure the current step stays visible with
        /// an error. With the skip flag, categories are applied and the request is denied; the deny
        /// result is not checked, and success is always reported.
        /// </summary>
        private void ApproveTheChanges()
        {
            bool successfull;

            if (!SkipChangingTheContact)
            {
                successfull = DisplayedPCC.SaveChangeRequest();
                if (successfull)
                {
                    if (ApproveCategories)
                    {
                        // Both category controls must record their checked state before the
                        // contact's categories are replaced, with CategoriesBefore's list passed
                        // as the current state.
                        CategoriesBefore.SetCheckedStateOfCategoriesAndTopics();
                        CategoriesToApply.SetCheckedStateOfCategoriesAndTopics();
                        CategoriesToApply.ReplaceCatTopicsOfContactWithThisCategoriesList(SelectedContactId, CategoriesBefore.CategoriesAndTopics, 1);
                    }

                    CleanUp();

                    ShowMessageLabel(CULabelling.getString("AcceptChangeSuccess"));
                }
                else
                {
                    ShowErrorLabel(CULabelling.getString("AcceptChangeFailed"));
                }
            }
            else
            {
                if (ApproveCategories)
                {
                    CategoriesBefore.SetCheckedStateOfCategoriesAndTopics();
                    CategoriesToApply.SetCheckedStateOfCategoriesAndTopics();
                    CategoriesToApply.ReplaceCatTopicsOfContactWithThisCategoriesList(SelectedContactId, CategoriesBefore.CategoriesAndTopics, 1);
                }

                DisplayedPCC.DenyChangeRequest();

                CleanUp();

                ShowMessageLabel(CULabelling.getString("AcceptChangeSuccess"));
            }

            
        }

        protected void btnDeny_Click(object sender, EventArgs e)
        {
            // The wizard is reset only after a successful deny; on failure the comparison stays
            // visible with an error.
            if (DisplayedPCC.DenyChangeRequest())
            {
                CleanUp();

                ShowMessageLabel(CULabelling.getString("DenyChangeSuccess"));
            }
            else
            {
                ShowErrorLabel(CULabelling.getString("DenyChangeFailed"));
            }
        }

        /// <summary>
        /// Returns to step 1 and rebinds the grid so it shows current data. It clears the skip
        /// flag, which would otherwise cause the next approved request to be denied instead of
        /// saved.
        /// </summary>
        protected void CleanUp()
        {
            ActiveStep = 1;

            GridViewContactsWithPendingChanges.DataBind();
            GridViewContactsWithPendingChanges.Visible = true;
            ComparisonTable.Visible = false;
            CategoriesCombinerPanel.Visible = false;

            SkipChangingTheContact = false;
        }

        /// <summary>
        /// Finds each row's value by the LabelIdentifier in its hidden field; List.Find returns the
        /// first match. When no match exists, Find returns null and the exception from the switch
        /// is swallowed, so the row is skipped. Checkbox rows store a bool, while dropdown and
        /// textbox rows store strings.
        /// </summary>
        protected void UpdateValuesInDisplayedPCC()
        {
            foreach (RepeaterItem item in RepeaterComparisonValues.Items)
            {
                if (item.ItemType == ListItemType.AlternatingItem || item.ItemType == ListItemType.Item)
                {
                    PendingContactChange.PendingContactChangeValue relevantChangeValue = null;
                    TextBox textBoxInComparisonValues = (TextBox)item.FindControl("TextBoxInComparisonValues");
                    CheckBox checkBoxInComparisonValues = (CheckBox)item.FindControl("CheckBoxInComparisonValues");
                    DropDownList dropDownListInComparisonValues = (DropDownList)item.FindControl("DropDownListInComparisonValues");
                    HiddenField hfLabelIdentifier = (HiddenField)item.FindControl("ItemIdentifier");

                    try
                    {
                        relevantChangeValue = DisplayedPCC.ValueList.Find(x => x.valueInformation.LabelIdentifier == hfLabelIdentifier.Value);

                        switch (relevantChangeValue.valueInformation.ControlType)
                        {
                            case PendingContactChange.ControlTypeToEdit.Checkbox:
                                relevantChangeValue.valueToUse = checkBoxInComparisonValues.Checked;
                                break;
                            case PendingContactChange.ControlTypeToEdit.DropDown:
                                relevantChangeValue.valueToUse = dropDownListInComparisonValues.SelectedValue;
                                break;
                            case PendingContactChange.ControlTypeToEdit.Textbox:
                                relevantChangeValue.valueToUse = textBoxInComparisonValues.Text;
                                break;
                            case PendingContactChange.ControlTypeToEdit.NotEditable:
                                break;
                            default:
                                break;
                        }
                    }
                    catch
                    {
                    }
                }
            }
        }

        protected void btnCancel_Click(object sender, EventArgs e)
        {
            CleanUp();
        }

        /// <summary>
        /// Header captions start at cell 1 because cell 0 holds the select link. For example, x
        /// runs from 1 for the ID caption to 6 for the modified caption. When the grid has fewer
        /// columns, the index error is swallowed and the remaining captions keep their defaults.
        /// </summary>
        protected void GridViewContactsWithPendingChanges_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            switch (e.Row.RowType)
            {
                case DataControlRowType.Header:

                    try
                    {
                        int x = 1;
                        e.Row.Cells[x++].Text = CULabelling.getString("ContactIDLabel");
                        e.Row.Cells[x++].Text = CULabelling.getString("LastNameLabel");
                        e.Row.Cells[x++].Text = CULabelling.getString("FirstNameLabel");
                        e.Row.Cells[x++].Text = CULabelling.getString("EmailLabel");
                        e.Row.Cells[x++].Text = CULabelling.getString("PhoneLabel");
                        e.Row.Cells[x].Text = CULabelling.getString("ModifiedLabel");
                    }
                    catch { }

                    break;
                case DataControlRowType.DataRow:

                    // Assumes the select column's first control is a LinkButton; any other control
                    // leaves the default text.
                    try
                    {
                        ((LinkButton)e.Row.Cells[0].Controls[0]).Text = CULabelling.getString("SelectLabel");
                    }
                    catch { }

                    break;
                case DataControlRowType.EmptyDataRow:

                    try
                    {
                        ((Label)e.Row.Cells[0].FindControl("NoChangesToApproveLabel")).Text = CULabelling.getString("NoPendingChanges");
                    }
                    catch { }

                    break;
            }
        }

        protected void btnGoBackToCompareContact_Click(object sender, EventArgs e)
        {
            // Skips rebinding so the edits made before moving to the categories step are kept.
            DisplayComparison(false);
        }

        /// <summary>
        /// The unboxing cast throws on a missing entry (null) or a non-int value, and the catch
        /// maps both to 1. For example, on the first request ViewState is empty, so the wizard
        /// starts at step 1.
        /// </summary>
        private int ActiveStep
        {
            get
            {
                Object stepObject = ViewState["ActiveStep"];

                try
                {
                    return (int)stepObject;
                }
                catch (Exception)
                {
                    return 1;
                }
            }

            set
            {
                ViewState["ActiveStep"] = value;
            }
        }

        /// <summary>
        /// Steps counted in the indicator: 3 with the categories step, otherwise 2.
        /// </summary>
        private int TotalSteps
        {
            get
            {
                return ApproveCategories ? 3 : 2;
            }
        }

        /// <summary>
        /// For example, with categories enabled and ActiveStep 2, the result is "&lt;Step text&gt;
        /// 2/3: &lt;check-and-correct-contact text&gt;". Any step other than 2 or 3 uses the step-1
        /// description.
        /// </summary>
        private string TextForStepIndicator
        {
            get
            {
                string step = CULabelling.getString("Step");
                string descriptionForStep = "";

                switch (ActiveStep)
                {
                    case 2:
                        descriptionForStep = CULabelling.getString("StepDescription_CheckAndCorrectContact");
                        break;
                    case 3:
                        descriptionForStep = CULabelling.getString("StepDescription_CheckAndCorrectCategories");
                        break;
                    default:
                        descriptionForStep = CULabelling.getString("StepDescription_SelectChangeToCheckAndApprove");
                        break;
                }

                return string.Format("{0} {1}/{2}: {3}", step, ActiveStep, TotalSteps, descriptionForStep);
            }
        }

        /// <summary>
        /// Read from the setting on every access, so a change to the setting can alter the wizard
        /// in the middle of a review.
        /// </summary>
        private bool ApproveCategories
        {
            get
            {
                return Renmenex.ContentUpdate.Utility.GetSettingValueBoolean("CheckCategoriesOnPendingContactChanges");
            }
        }

        /// <summary>
        /// Defaults to false when absent; the ?? runs before the unboxing cast, so a missing entry
        /// does not throw.
        /// </summary>
        public bool SkipChangingTheContact
        {
            get
            {
                return (bool)(ViewState["SkipChangingTheContact"] ?? false);
            }

            set
            {
                ViewState["SkipChangingTheContact"] = value;
            }
        }

        protected void NotUseEmptyFields_CheckedChanged(object sender, EventArgs e)
        {
            UpdateEmptyValuesInGrid(NotUseEmptyFields.Checked);
        }

        /// <summary>
        /// Acts only on rows whose requested value is empty while the active value is not. With
        /// true, the value to use becomes the active value; with false, it goes back to the empty
        /// requested value. The branch is chosen by which input control ItemDataBound made visible,
        /// so NotEditable rows are skipped.
        /// </summary>
        protected void UpdateEmptyValuesInGrid(bool notUseEmptyFields)
        {
            foreach (RepeaterItem item in RepeaterComparisonValues.Items)
            {
                if (item.ItemType == ListItemType.AlternatingItem || item.ItemType == ListItemType.Item)
                {
                    TextBox textBoxInComparisonValues = (TextBox)item.FindControl("TextBoxInComparisonValues");
                    CheckBox checkBoxInComparisonValues = (CheckBox)item.FindControl("CheckBoxInComparisonValues");
                    DropDownList dropDownListInComparisonValues = (DropDownList)item.FindControl("DropDownListInComparisonValues");

                    Label labelForChangeRequestValue = (Label)item.FindControl("LabelForChangeRequestValue");
                    Label labelForOriginalValue = (Label)item.FindControl("LabelForOriginalValue");

                    CheckBox checkboxForChangeRequestValue = (CheckBox)item.FindControl("CheckboxForChangeRequestValue");
                    CheckBox checkboxForOriginalValue = (CheckBox)item.FindControl("CheckboxForOriginalValue");

                    if (dropDownListInComparisonValues.Visible)
                    {
                        // Labels are HTML-encoded, so the text is decoded before it is matched
                        // against the item texts. With false the text searched for is empty, so
                        // the selection changes only if some item has empty text.
                        if (string.IsNullOrEmpty(labelForChangeRequestValue.Text) &&
                            !string.IsNullOrEmpty(labelForOriginalValue.Text))
                        {
                            ListItem itemToSelect = dropDownListInComparisonValues.Items.FindByText(
                                HttpUtility.HtmlDecode(notUseEmptyFields ? labelForOriginalValue.Text : labelForChangeRequestValue.Text));
                            if (itemToSelect != null)
                            {
                                dropDownListInComparisonValues.SelectedValue = itemToSelect.Value;
                            }
                        }
                    }
                    else if (checkBoxInComparisonValues.Visible)
                    {
                        // For checkboxes "empty" means requested unchecked while the original is
                        // checked.
                        if (checkboxForChangeRequestValue.Checked == false && checkboxForOriginalValue.Checked == true)
                        {
                            checkBoxInComparisonValues.Checked = notUseEmptyFields ? checkboxForOriginalValue.Checked : checkboxForChangeRequestValue.Checked;
                        }
                    }
                    else if (textBoxInComparisonValues.Visible)
                    {
                        // For example, with original "Berlin" and an empty request, true sets the
                        // textbox to "Berlin" and false clears it.
                        if (string.IsNullOrEmpty(labelForChangeRequestValue.Text) &&
                            !string.IsNullOrEmpty(labelForOriginalValue.Text))
                        {
                            textBoxInComparisonValues.Text = HttpUtility.HtmlDecode(notUseEmptyFields ? labelForOriginalValue.Text : labelForChangeRequestValue.Text);
                        }
                    }

                }
            }
        }
    }
}
