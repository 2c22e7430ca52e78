/*
 * Runs a multi-step approval wizard for requests to create new contacts. Step 1 lists pending
 * requests in a grid. Step 2 shows the requested values beside editable controls. Step 3, shown
 * only when the CheckCategoriesOnPendingNewContacts setting is on, lets the admin adjust the
 * requested categories. The selected request is kept as a PendingContactChange in view state
 * (DisplayedPCC), and the current step is kept in view state (ActiveStep), so both survive
 * postbacks between the steps. Approving saves the contact, looks up its new ID by e-mail and
 * writes the category selection. Denying rejects the request. Both then return to step 1.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Renmenex.Contact.UI.Controls;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;

namespace Renmenex.Contact.UI.Address
{
    public class PendingNewContacts : System.Web.UI.Page
    {
        /// <summary>
        /// Stays null if the user's UI language cannot be read. MaskLanguage then falls back to 0.
        /// </summary>
        private int? _maskLanguage;

        protected Renmenex.Labelling.Labelling CULabelling;
        protected Labelling LocRM;
        private int? userID;

        protected HtmlHead Head1;
        protected HtmlForm form1;
        protected HtmlGenericControl TitleLabel;
        protected Renmenex.Contact.UI.Address.controls.TabBar BarWithTabs;
        protected Label LabelError;
        protected Label LabelMessage;
        protected Label LblStepIndicator;
        protected GridView GridViewNewContactsToApprove;
        protected ObjectDataSource ObjectDSPendingNewContacts;
        protected Panel ComparisionTable;
        protected Literal LblPropertyName;
        protected Literal LblRequestedChange;
        protected Literal LblValueToUse;
        protected Repeater RepeaterComparisionValues;
        protected Button btnContinueWithTheNextStep;
        protected Button btnDeny;
        protected Button btnCancel;
        protected Panel CategoriesCheckPanel;
        protected Literal LblRequestedChangeCategories;
        protected Literal LblValueToUseCategories;
        protected CategoriesV3 CategoriesInRequest;
        protected CategoriesV3 CategoriesToApply;
        protected Button btnAcceptCategories;
        protected Button btnGoBackToCompareContact;
        protected Button btnCancelCategories;

        private int MaskLanguage { get { return _maskLanguage ?? 0; } }

        /// <summary>
        /// Stored in view state so the chosen request and the admin's edits carry over from one
        /// postback to the next. It is null until a grid row is selected.
        /// </summary>
        public PendingContactChange DisplayedPCC
        {
            get { return this.ViewState["DisplayedPCC"] as PendingContactChange; }
            set { this.ViewState["DisplayedPCC"] = value; }
        }

        protected void Page_Load(object sender, EventArgs e)
        {
            HideMessageLabels();

            #region Status, Shop, Language, CookieID
            try
            {
                // Any failure reading the language is swallowed, and the page is labelled using
                // language 0.
                _maskLanguage = Identity.UILanguageId;
            }
            catch
            {
            }

            // Two labelling objects are created: CULabelling is used for fixed captions, and LocRM
            // for the field names in the comparison repeater.
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            LocRM = new Labelling(MaskLanguage.ToString());
            Labelling();

            userID = Identity.ContactId;

            User thisUser = new User();
            thisUser.Load(userID ?? 0);

            #endregion

            Address.AddressTabBar(BarWithTabs, CULabelling, Request.QueryString["ContactID"]);
            BarWithTabs.SetSelectedTabBasedOnCaption(CULabelling.getString("PendingNewContactsLabel"));
            // The confirm dialog goes on whichever button performs the final approval. With
            // categories on, that is the accept-categories button. Without them, it is the
            // continue button, which then approves directly.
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
        /// For setting the Step-Indicator-Text
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void Page_PreRender(object sender, EventArgs e)
        {
            // PreRender runs after the click handlers, so the indicator shows the step that a
            // handler has just set.
            LblStepIndicator.Text = TextForStepIndicator;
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

        protected string ReallyAcceptChangesQuestion { get { return CULabelling.getString("ReallyAcceptChangesQuestion"); } }

        private void Labelling()
        {
            TitleLabel.InnerText = this.CULabelling.getString("UserManagementLabel");
            LblPropertyName.Text = CULabelling.getString("PropertyNameLabel");
            LblRequestedChange.Text = CULabelling.getString("RequestedChangeLabel");
            LblValueToUse.Text = CULabelling.getString("ValueToUseLabel");
            LblRequestedChangeCategories.Text = CULabelling.getString("RequestedChangeLabel");
            LblValueToUseCategories.Text = CULabelling.getString("ValueToUseLabel");
            btnDeny.Text = CULabelling.getString("DenyChanges");
            btnContinueWithTheNextStep.Text = CULabelling.getString(ApproveCategories ? "ContinueWithTheNextStep" : "AcceptChanges");
            btnCancel.Text = CULabelling.getString("CancelButton");

            btnAcceptCategories.Text = CULabelling.getString("AcceptChanges");
            btnGoBackToCompareContact.Text = CULabelling.getString("BackToReviewContact");
            btnCancelCategories.Text = CULabelling.getString("CancelButton");

            // set language of Categories
            CategoriesInRequest.FormLang = MaskLanguage;
            CategoriesToApply.FormLang = MaskLanguage;
        }

        /// <summary>
        /// Chooses a data source and text field by field identifier, then binds the list. It
        /// returns false without binding for an unknown identifier, which lets the caller hide the
        /// drop-down. Every source binds on its "ID" value field, except the investor-type reader.
        /// </summary>
        private bool FillDropDown(ref DropDownList ddl, string valueIdentifier)
        {
            bool hasItems = true;
            ddl.DataValueField = "ID";
            switch (valueIdentifier)
            {
                #region switch-statments
                //Country
                case "CountryCode":
                    ddl.DataSource = new Countries(MaskLanguage, false);
                    ddl.DataTextField = "CountryName";
                    break;

                //LanguageID
                case "LanguageID":
                    Languages cbLanguages = new Languages();
                    cbLanguages.Load(0);
                    ddl.DataSource = cbLanguages;
                    ddl.DataTextField = "Name";
                    break;

                //SalutationID
                case "SalutationID":
                    ddl.DataSource = new Salutations(false, MaskLanguage);
                    ddl.DataTextField = "SalutationSingular";
                    break;

                //SalutationLongID
                case "SalutationLongID":
                    ddl.DataSource = new SalutationsLong(false, MaskLanguage);
                    ddl.DataTextField = "SalutationLongSingular";
                    break;

                //TitleID
                case "TitleID":
                    ddl.DataSource = new Titles(MaskLanguage, false);
                    ddl.DataTextField = "Titlename";
                    break;

                //PositionID
                case "PositionID":
                    ddl.DataSource = new Positions(MaskLanguage, false);
                    ddl.DataTextField = "Positionname";
                    break;

                //JobID
                case "JobID":
                    ddl.DataSource = new Jobs(MaskLanguage, false);
                    ddl.DataTextField = "Jobname";
                    break;

                //BranchID
                case "BranchID":
                    ddl.DataSource = new Branches(MaskLanguage, false);
                    ddl.DataTextField = "Branchname";
                    break;

                //EmployeeID
                case "EmployeeID":
                    ddl.DataSource = new EmployeeNumbers();
                    ddl.DataTextField = "Employees";
                    break;

                //DepartementID
                case "DepartementID":
                    ddl.DataSource = new Departments(MaskLanguage, false);
                    ddl.DataTextField = "DepartmentName";
                    break;

                //SexID
                case "SexID":
                    ddl.DataSource = new Sexes(MaskLanguage, false);
                    ddl.DataTextField = "SexName";
                    break;

                //MaritalStatusID
                case "MaritalStatusID":
                    ddl.DataSource = new MaritalStates(MaskLanguage, false);
                    ddl.DataTextField = "MaritalStatusName";
                    break;

                //MailFormatID
                case "MailFormatID":
                    ddl.DataSource = new MailFormats(false);
                    ddl.DataTextField = "MailFormatName";
                    break;

                //ContactStatus
                case "ContactStatus":
                    ddl.DataSource = new ContactStates(MaskLanguage);
                    ddl.DataTextField = "ContactStatusName";
                    // This index is set before DataBind, and the caller later sets SelectedValue
                    // from the request, which decides the final selection.
                    ddl.SelectedIndex = 2;
                    break;

                //adrRegionID
                case "adrRegionID":
                    ddl.DataSource = new Regions(MaskLanguage, false);
                    ddl.DataTextField = "RegionName";
                    break;

                //adrDistrictID
                case "adrDistrictID":
                    ddl.DataSource = new Districts(MaskLanguage, false);
                    ddl.DataTextField = "DistrictName";
                    break;

                //adrSupplementID1
                case "adrSupplementID1":
                    ddl.DataSource = new Supplements(MaskLanguage, false, 1);
                    ddl.DataTextField = "SupplementName";
                    break;

                //adrSupplementID2
                case "adrSupplementID2":
                    ddl.DataSource = new Supplements(MaskLanguage, false, 2);
                    ddl.DataTextField = "SupplementName";
                    break;

                //adrSupplementID3
                case "adrSupplementID3":
                    ddl.DataSource = new Supplements(MaskLanguage, false, 3);
                    ddl.DataTextField = "SupplementName";
                    break;

                //adrSupplementID4
                case "adrSupplementID4":
                    ddl.DataSource = new Supplements(MaskLanguage, false, 4);
                    ddl.DataTextField = "SupplementName";
                    break;

                //InvestorTypeID
                case "InvestorTypeID":
                    SqlDataReader InvestorReader = null;
                    string strSql = string.Format("Select InvestorType_Id as id, LTRIM(Rtrim(InvestorType)) as text " +
                                    " From NL_InvestorType " +
                                    " Where status = 1 AND fk_language_id = {0}  " +
                                    " Order By InvestorType ASC", MaskLanguage);
                    // A live data reader is bound directly. It is closed after DataBind below, and
                    // close errors are ignored.
                    InvestorReader = DB.ExecuteReader(strSql);
                    ddl.DataSource = InvestorReader;
                    ddl.DataTextField = "text";
                    ddl.DataValueField = "id";

                    break;

                //nichts zum Datenbinden gefunden
                default:
                    hasItems = false;
                    break;

                #endregion
            }

            if (hasItems)
            {
                ddl.DataBind();
                // Only the reader source needs closing, because the other sources are in-memory
                // collections.
                if (ddl.DataSource is SqlDataReader)
                {
                    try
                    {
                        ((SqlDataReader)ddl.DataSource).Close();
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            return hasItems;
        }

        /// <summary>
        /// Copies the admin's edits into DisplayedPCC and then checks that the chosen e-mail is
        /// free. Categories are loaded in both cases, so that ApproveTheChanges has
        /// CategoriesToApply filled even when the category step is skipped. If the e-mail check
        /// fails, the page stays on step 2 with an error.
        /// </summary>
        protected void btnContinueWithTheNextStep_Click(object sender, EventArgs e)
        {
            UpdateValuesInDisplayedPCC();
            if (CheckEmail())
            {
                LoadCategoriesIntoLists();
                if (ApproveCategories)
                {
                    DisplayCategoriesPanel();
                }
                else
                {
                    ApproveTheChanges();
                }
            }
        }

        /// <summary>
        /// Takes the e-mail that will be used, meaning the admin's value where one was set. A false
        /// result from Contact.CheckEmail shows the "already used" error and stops the caller.
        /// </summary>
        private bool CheckEmail()
        {
            string emailToCheck = DisplayedPCC.GetEmailToUseFromValueList();
            bool isEmailAvailable = Contact.CheckEmail(emailToCheck);
            if (!isEmailAvailable)
                ShowErrorEmailInUse(emailToCheck);
            return isEmailAvailable;
        }

        /// <summary>
        /// Does not re-read the repeater. It relies on DisplayedPCC still holding the values copied
        /// in step 2.
        /// </summary>
        protected void btnAcceptCategories_Click(object sender, EventArgs e)
        {
            if (CheckEmail())
            {
                ApproveTheChanges();
            }

        }

        /// <summary>
        /// The e-mail is read before saving because the new contact has no ID yet. After the save,
        /// the ID is looked up by that e-mail address. The checkbox state from the category panel
        /// is applied only if that panel was shown. Otherwise, the categories are written as they
        /// were loaded from the request.
        /// </summary>
        private void ApproveTheChanges()
        {
            string emailToCheck = DisplayedPCC.GetEmailToUseFromValueList();
            if (DisplayedPCC.SaveNewAcceptedContact())
            {
                int newContactID = Contact.GetContactID(emailToCheck);

                if (ApproveCategories)
                {
                    CategoriesToApply.SetCheckedStateOfCategoriesAndTopics();
                }
                CategoriesToApply.ReplaceCatTopicsOfContactWithThisCategoriesList(newContactID, null, 36);
                CleanUp();
                ShowMessageLabel(CULabelling.getString("AcceptChangeSuccess"));
            }
            else
            {
                ShowErrorLabel(CULabelling.getString("AcceptChangeFailed"));
            }
        }

        private void ShowErrorEmailInUse(string emailToCheck)
        {
            // The address is HTML-encoded because it comes from the request and is shown as label
            // text.
            ShowErrorLabel(string.Format("eMail '{0}' is already used by an existing active contact. please change it.", HttpUtility.HtmlEncode(emailToCheck)));
        }

        protected void btnDeny_Click(object sender, EventArgs e)
        {
            if (DisplayedPCC.RejectContactRequest())
            {
                CleanUp();
                ShowMessageLabel(CULabelling.getString("DenyChangeSuccess"));
            }
            else
            {
                ShowErrorLabel(CULabelling.getString("DenyChangeFailed"));
            }

        }

        protected void btnCancel_Click(object sender, EventArgs e)
        {
            CleanUp();
        }

        /// <summary>
        /// Returns to step 2 without rebinding, so the repeater keeps the values the admin already
        /// edited.
        /// </summary>
        protected void btnGoBackToCompareContact_Click(object sender, EventArgs e)
        {
            DisplayComparision();
        }

        protected void GridViewNewContactsToApprove_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            switch (e.Row.RowType)
            {
                case DataControlRowType.Header:
                    try
                    {
                        // Cell 0 holds the select button, so the captions start at cell 1. If the
                        // grid has fewer columns, the exception is swallowed and the remaining
                        // captions are left as they are.
                        int i = 1; // wegen SelectButton
                        e.Row.Cells[i++].Text = CULabelling.getString("LastNameLabel");
                        e.Row.Cells[i++].Text = CULabelling.getString("FirstNameLabel");
                        e.Row.Cells[i++].Text = CULabelling.getString("EmailLabel");
                        e.Row.Cells[i++].Text = CULabelling.getString("PhoneLabel");
                        e.Row.Cells[i++].Text = CULabelling.getString("CityLabel");
                        e.Row.Cells[i++].Text = CULabelling.getString("ModifiedLabel");
                    }
                    catch { } 
                    break;
                case DataControlRowType.DataRow:
                    try
                    {
                        // Assumes the first control in cell 0 is the select LinkButton. Any other
                        // layout is ignored by the empty catch.
                        LinkButton linkBtn = e.Row.Cells[0].Controls[0] as LinkButton;
                        linkBtn.Text = CULabelling.getString("SelectLabel");
                    }
                    catch { } 
                    break;
                case DataControlRowType.EmptyDataRow:
                    try
                    {
                        Label emptyDataLabel = e.Row.Cells[0].FindControl("NoChangesToApproveLabel") as Label;
                        emptyDataLabel.Text = CULabelling.getString("NoPendingChanges");
                    }
                    catch { } 
                    break;                    
            }
        }

        protected void GridViewNewContactsToApprove_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (GridViewNewContactsToApprove.SelectedIndex > -1)
            {
                // A selected key that is not an int becomes -1 before a PendingContactChange of
                // type NewContact is built from it.
                loadDataToCompare(GridViewNewContactsToApprove.SelectedValue as int? ?? -1);
                // True rebinds the repeater from the newly loaded request.
                DisplayComparision(true);
            }
            else
            {
                ComparisionTable.Visible = false;
            }
        }

        protected void loadDataToCompare(int contactHistoryID)
        {
            DisplayedPCC = new PendingContactChange(contactHistoryID, PendingContactChange.PendingChangeType.NewContact);
            
        }

        /// <summary>
        /// Finds the value whose identifier matches the e-mail identifier and checks the admin's
        /// chosen value, not the requested one. If no such entry exists, Find returns null and the
        /// call throws.
        /// </summary>
        protected bool CheckSelectedEmailIsAvailable()
        {
            var emailValue = DisplayedPCC.ValueList.Find(pccv => pccv.valueInformation.LabelIdentifier == PendingContactChange.EmailIdentifierString);
            return Contact.CheckEmail(emailValue.valueToUse.ToString());
        }

        /// <summary>
        /// Switches to step 2 by showing the comparison panel and hiding the grid and the category
        /// panel.
        /// </summary>
        protected void DisplayComparision(bool rebindData = false)
        {
            ActiveStep = 2;
            ComparisionTable.Visible = true;
            CategoriesCheckPanel.Visible = false;
            GridViewNewContactsToApprove.Visible = false;

            if (rebindData) // wenn tatsächlich neu ausgewählt wird. nicht wenn zurück geholt wird.
            {
                RepeaterComparisionValues.DataSource = DisplayedPCC.ValueList;
                RepeaterComparisionValues.DataBind();
            }
        }

        /// <summary>
        /// Fills one repeater row per requested value. The hidden field records the value's
        /// identifier, so UpdateValuesInDisplayedPCC can match the row back to its entry. Each
        /// control type makes one editor visible, which is preset to the requested value.
        /// </summary>
        protected void RepeaterComparisionValues_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            if ((e.Item.ItemType == ListItemType.AlternatingItem) |
                (e.Item.ItemType == ListItemType.Item))
            {
                PendingContactChange.PendingContactChangeValue dataBoundItem = e.Item.DataItem as PendingContactChange.PendingContactChangeValue;

                 // das, was erfasst wurde
                Label LabelWhatWasSubmited = (Label)e.Item.FindControl("Label");
                TextBox Textbox = (TextBox)e.Item.FindControl("TextBoxInComparisionValues");
                CheckBox Checkbox = (CheckBox)e.Item.FindControl("CheckBoxInComparisionValues");
                DropDownList ddl = (DropDownList)e.Item.FindControl("DropDownListInComparisionValues");

                Label LabelForChangeRequestValue = (Label)e.Item.FindControl("LabelForChangeRequestValue");
                CheckBox CheckboxForChangeRequestValue = (CheckBox)e.Item.FindControl("CheckboxForChangeRequestValue");
                HiddenField LabelIdentifierHiddenField = (HiddenField)e.Item.FindControl("ItemIdentifier");

                LabelIdentifierHiddenField.Value = dataBoundItem.valueInformation.LabelIdentifier;

                LabelWhatWasSubmited.Text = LocRM.GetString(dataBoundItem.valueInformation.LabelIdentifier);

                // The single & evaluates both sides, so FillDropDown binds the row's drop-down
                // even for non-drop-down items whose identifier it knows. If it returns false for
                // a DropDown item, none of the later branches match that type, and the row shows
                // only its caption.
                if ((dataBoundItem.valueInformation.ControlType == PendingContactChange.ControlTypeToEdit.DropDown) &
                    (FillDropDown(ref ddl, dataBoundItem.valueInformation.LabelIdentifier)))
                {
                    ddl.Visible = true;
                    #region zuerst LabelForChangeRequestValue

                    // Text des Labels ist der angegebene Text aus der DropDownList
                        try
                        {
                            // The requested-value column shows the list text for the requested ID.
                            // It stays empty when the ID is not in the list.
                            ListItem itemByValue = ddl.Items.FindByValue(dataBoundItem.valueChangeRequest.ToString());

                            if (itemByValue != null)
                            {
                                LabelForChangeRequestValue.Text = itemByValue.Text;
                            }
                        }
                        catch (Exception ex)
                        {
                            //nichts
                        }
                        #endregion

                    // dann den Wert im DropDown auswählen
                    try
                    {
                        // Setting a value that is not in the list throws. The error is swallowed,
                        // and the list keeps its default selection.
                        ddl.SelectedValue = dataBoundItem.valueChangeRequest.ToString();
                    }
                    catch (Exception ex)
                    {
                        //nichts
                    }

                }
                else if (dataBoundItem.valueInformation.ControlType == PendingContactChange.ControlTypeToEdit.Checkbox)
                {
                    #region zuerst LabelWhatWasSubmited
                    Checkbox.Visible = true;
                    try
                    {                       
                        // Both checkboxes start from the requested value. A value that
                        // Convert.ToBoolean cannot read leaves them unchecked.
                        Checkbox.Checked = Convert.ToBoolean(dataBoundItem.valueChangeRequest);                        
                    }
                    catch (Exception ex)
                    {
                        Checkbox.Checked = false;
                    }
                    #endregion

                    #region dann LabelForChangeRequestValue
                    LabelForChangeRequestValue.Visible = false;
                    CheckboxForChangeRequestValue.Visible = true;

                    try
                    {
                        CheckboxForChangeRequestValue.Checked = Convert.ToBoolean(dataBoundItem.valueChangeRequest);
                    }
                    catch (Exception ex)
                    {
                        CheckboxForChangeRequestValue.Checked = false;
                    }
                    #endregion
                }
                else if (dataBoundItem.valueInformation.ControlType == PendingContactChange.ControlTypeToEdit.Textbox)
                {
                    try
                    {
                        #region zuerst LabelWhatWasSubmited
                        Textbox.Visible = true;
                        // A null requested value throws on ToString. The catch then leaves both
                        // the textbox and the label blank.
                        Textbox.Text = dataBoundItem.valueChangeRequest.ToString();

                        #endregion

                        #region dann LabelForChangeRequestValue
                        LabelForChangeRequestValue.Text = HttpUtility.HtmlEncode(dataBoundItem.valueChangeRequest.ToString());
                        #endregion
                    }
                    catch (Exception ex)
                    {
                        //nichts
                    }
                }

                else if (dataBoundItem.valueInformation.ControlType == PendingContactChange.ControlTypeToEdit.NotEditable)
                {
                    try
                    {

                        #region dann LabelForChangeRequestValue
                        LabelForChangeRequestValue.Text = HttpUtility.HtmlEncode(dataBoundItem.valueChangeRequest.ToString());
                        #endregion
                    }
                    catch (Exception ex)
                    {
                        //nichts
                    }
                }
                else // alles andere sind "Unknowns", die nicht angezeigt werden sollen
                {
                }

                
            }
        }

        /// <summary>
        /// Switches to step 3 and reloads the category lists, so the panel starts from the
        /// request's categories.
        /// </summary>
        protected void DisplayCategoriesPanel()
        {
            ActiveStep = 3;
            CategoriesCheckPanel.Visible = true;
            ComparisionTable.Visible = false;
            GridViewNewContactsToApprove.Visible = false;

            LoadCategoriesIntoLists();
        }

        private void LoadCategoriesIntoLists()
        {
            // Loads the categories attached to the selected change request, using -1 when no row
            // is selected. CategoriesToApply starts as the same list and holds the admin's
            // editable copy.
            CategoriesInRequest.SetCategoriesList(new CategoriesList(formLang: MaskLanguage, formId: 2, contactId: null, changeRequestId: GridViewNewContactsToApprove.SelectedValue as int? ?? -1));
            CategoriesToApply.SetCategoriesList(CategoriesInRequest.CategoriesAndTopics);
        }

        /// <summary>
        /// Resets the wizard to step 1. The grid is rebound from its data source and the other
        /// panels are hidden.
        /// </summary>
        protected void CleanUp()
        {
            ActiveStep = 1;
            GridViewNewContactsToApprove.DataBind();
            GridViewNewContactsToApprove.Visible = true;
            ComparisionTable.Visible = false;
            CategoriesCheckPanel.Visible = false;
        }

        /// <summary>
        /// Copies each editable control's current state into the matching entry's valueToUse: a
        /// bool for checkboxes and a string for drop-downs and textboxes. Rows whose identifier has
        /// no entry make Find return null, and the exception skips that row.
        /// </summary>
        protected void UpdateValuesInDisplayedPCC()
        {
            // displayed Values - die Auswahl des Admins kann auf einen anderen Wert verändert worden sein.
            foreach (RepeaterItem item in RepeaterComparisionValues.Items)
            {
                if ((item.ItemType == ListItemType.AlternatingItem) |
                    (item.ItemType == ListItemType.Item))
                {
                    TextBox Textbox = (TextBox)item.FindControl("TextBoxInComparisionValues");
                    CheckBox Checkbox = (CheckBox)item.FindControl("CheckBoxInComparisionValues");
                    DropDownList ddl = (DropDownList)item.FindControl("DropDownListInComparisionValues");
                    HiddenField hfLabelIdentifier = (HiddenField)item.FindControl("ItemIdentifier");

                    try
                    {
                        var relevantChangeValue = DisplayedPCC.ValueList.Find(x => x.valueInformation.LabelIdentifier == hfLabelIdentifier.Value);

                        switch (relevantChangeValue.valueInformation.ControlType)
                        {
                            case PendingContactChange.ControlTypeToEdit.Checkbox: //"CheckBox":
                                relevantChangeValue.valueToUse = Checkbox.Checked;
                                break;
                            case PendingContactChange.ControlTypeToEdit.DropDown: //"DropDownList":
                                relevantChangeValue.valueToUse = ddl.SelectedValue;
                                break;
                            case PendingContactChange.ControlTypeToEdit.Textbox: //"TextBox":
                                relevantChangeValue.valueToUse = Textbox.Text;
                                break;
                            case PendingContactChange.ControlTypeToEdit.NotEditable://"Label":
                                break;
                            default://"Unknown":
                                break;
                        }
                    }
                    catch
                    {

                    }
                    
                }
            }
        }

        #region private variables
        /// <summary>
        /// Returns 1 when nothing is stored yet, because casting null to int throws and the catch
        /// returns the default.
        /// </summary>
        private int ActiveStep
        {
            get
            {
                object activeStepObject = this.ViewState["ActiveStep"];
                try
                {
                    return (int)activeStepObject; // der ist schon da, daher wird er zugewiesen
                }
                catch (Exception ex)
                {
                    return 1;
                }
            }
            set
            {
                this.ViewState["ActiveStep"] = value;
            }
        }
        
        /// <summary>
        /// Two steps without the category check and three with it.
        /// </summary>
        private int TotalSteps { get {return ApproveCategories ? 3: 2;} }

        private string TextForStepIndicator
        {
            get
            {
                string step = CULabelling.getString("Step");
                string stepDescription = "";
                switch (ActiveStep)
                {
                    case 2:
                        stepDescription = CULabelling.getString("StepDescription_CheckAndCorrectContact");
                        break;
                    case 3:
                        stepDescription = CULabelling.getString("StepDescription_CheckAndCorrectCategories");
                        break;
                    default: // 1
                        stepDescription = CULabelling.getString("StepDescription_SelectChangeToCheckAndApprove");
                        break;
                }
                // For example, step 2 with categories on gives "Step 2/3: " followed by the step-2
                // description, with the caption words taken from labelling.
                return string.Format("{0} {1}/{2}: {3}", step, ActiveStep, TotalSteps, stepDescription);
            }
        }

        private bool ApproveCategories
        {
            get
            {
                // Read on every access, so a changed setting takes effect on the next request.
                return Renmenex.ContentUpdate.Utility.GetSettingValueBoolean("CheckCategoriesOnPendingNewContacts");
            }
        }
    #endregion
    }
}
