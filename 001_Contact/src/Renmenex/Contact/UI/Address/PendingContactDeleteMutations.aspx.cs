/*
 * Lets a user review pending contact-deletion requests in two steps. First the user picks a
 * request in GridViewContactMutationsToApprove, which pre-fills the searchAddress control from the
 * stored old-address record. Then the user picks a matching contact, which loads a
 * PendingContactChange and shows its values in the comparison repeater. Accepting sets the chosen
 * contact's status to "99", deletes the selected old-address record and resets the page; denying
 * only deletes that record. Selection state survives postbacks in ViewState, and Page_PreRender
 * turns ActiveStep into the step indicator text.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Renmenex.Labelling;
using Renmenex.Contact.UI.Address.controls;

namespace Renmenex.Contact.UI.Address
{
    public partial class PendingContactDeleteMutations : System.Web.UI.Page
    {
        /// <summary>
        /// Stays null when the identity lookup fails, in which case MaskLanguage reads 0.
        /// </summary>
        private int? _maskLanguage = null;
        private int MaskLanguage { get { return _maskLanguage.GetValueOrDefault(0); } }

        protected Renmenex.Labelling.Labelling CULabelling;
        protected Labelling LocRM;
        /// <summary>
        /// Filled from the login identity in Page_Load. When it is null, the user record is loaded
        /// with 0.
        /// </summary>
        private int? userID = null;


        #region ViewState

        /// <summary>
        /// Kept in ViewState so the contact chosen in step 2 survives the postback from the accept
        /// button. It reads 0 when nothing has been stored.
        /// </summary>
        public int SelectedContactId
        {
            get { 
                if(ViewState["SelectedContactId"]==null) return 0;
                else return (int)ViewState["SelectedContactId"]; 
            }
            set { ViewState["SelectedContactId"] = value; }
        }

        /// <summary>
        /// The pending change for the selected contact, stored in ViewState so the comparison can
        /// be shown again across postbacks. The as-cast yields null when nothing is stored, and
        /// ViewState can only persist the object if its type is serializable.
        /// </summary>
        public PendingContactChange DisplayedPCC
        {
            get
            {
                return ViewState["DisplayedPCC"] as PendingContactChange;
            }
            set
            {
                ViewState["DisplayedPCC"] = value;
            }
        }

        #endregion
        #region button and label events

        /// <summary>
        /// InitializeComponent runs before base.OnInit, so the ContactChosen subscription exists
        /// before the search control can raise the event later in the page cycle.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {

            //
            // CODEGEN: Dieser Aufruf ist für den ASP.NET-Webformular-Designer erforderlich.
            //
            InitializeComponent();
            base.OnInit(e);
        }

        private void InitializeComponent()
        {
            searchAddress.ContactChosen += searchAddress_ContactChosen;
        }

        /// <summary>
        /// A null ContactId means no contact is chosen, so the page returns to step 1 with the
        /// grid. Otherwise the change data is loaded first, because DisplayComparision binds
        /// DisplayedPCC.
        /// </summary>
        protected void searchAddress_ContactChosen(object sender, controls.SearchAddressForMutation.ContactChosenEventArgs e)
        {
            if(e.ContactId!=null){
                loadDataToCompare(e.ContactId.Value);
                DisplayComparision();
            }else{
                HideComparison();
            }
        }

        /// <summary>
        /// Runs before any click or selection handler on a postback. Labels and labelling objects
        /// are therefore ready for those handlers, and stale message text is cleared before a
        /// handler shows new text.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            HideMessageLabels();
            try
            {
                // The id is turned into text and parsed back; any failure leaves _maskLanguage
                // null.
                _maskLanguage = Int32.Parse(Renmenex.ContentUpdate.Identity.UILanguageId.ToString());
            }
            catch { }
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            // LocRM takes the language as text while CULabelling takes it as an integer. LocRM
            // supplies the property names shown in the comparison rows.
            LocRM = new Labelling(MaskLanguage.ToString());
            Labelling();
            
            // Get the User's ID from the login
            userID = Renmenex.ContentUpdate.Identity.ContactId;
            Renmenex.ContentUpdate.User user = new Renmenex.ContentUpdate.User();
            user.Load(userID.GetValueOrDefault(0));
            // Builds the address tab bar from the ContactID query value. The next line selects
            // this page's tab by its caption, using the literal key when the labelled caption is
            // empty.
            Address.AddressTabBar(this.BarWithTabs, this.CULabelling, Request.QueryString["ContactID"]);
            BarWithTabs.SetSelectedTabBasedOnCaption((String.IsNullOrEmpty(CULabelling.getString("PendingContactDeleteMutationsLabel")) ? "PendingContactDeleteMutations" : CULabelling.getString("PendingContactDeleteMutationsLabel")));
            // The labelled question is placed inside single quotes in the client script, and the
            // accept postback only happens if the user confirms.
            btnAccept.OnClientClick = string.Format("return confirm('{0}')",ReallyAcceptChangesQuestion);
        }
        /// <summary>
        /// PreRender runs after all event handlers, so the indicator shows the ActiveStep they left
        /// behind.
        /// </summary>
        protected void Page_PreRender(object sender, EventArgs e)
        {
            LblStepIndicator.Text = TextForStepIndicator;
        }

        protected String ReallyAcceptChangesQuestion { get { return CULabelling.getString("ReallyAcceptChangesQuestion"); } }


        /// <summary>
        /// btnDeleteHis and btnDeny both receive the DenyChanges text.
        /// </summary>
        void Labelling()
        {
            TitleLabel.InnerText = CULabelling.getString("UserManagementLabel");
            LblPropertyName.Text = CULabelling.getString("PropertyNameLabel");
            btnDeleteHis.Text = CULabelling.getString("DenyChanges");
            btnDeny.Text = CULabelling.getString("DenyChanges");
            btnAccept.Text = CULabelling.getString("AcceptChanges");
            btnCancel.Text = CULabelling.getString("CancelButton");
            btnCancelLeftSide.Text = CULabelling.getString("CancelButton");        
        }

        /// <summary>
        /// Hides both labels and clears their text; ShowErrorLabel and ShowMessageLabel each make
        /// one label visible again.
        /// </summary>
        void HideMessageLabels()
        {
            LabelError.Visible = false;
            LabelMessage.Visible = false;

            LabelError.Text = "";
            LabelMessage.Text = "";
        }

        void ShowErrorLabel(string errorText)
        {
            LabelError.Visible = true;
            LabelError.Text = errorText;
        }

        void ShowMessageLabel(string messageText)
        {
            LabelMessage.Visible = true;
            LabelMessage.Text = messageText;
        }

        /// <summary>
        /// Binds ddl to the lookup list that matches a property identifier and returns whether that
        /// identifier was known. Unknown identifiers leave ddl unbound and return false. Every list
        /// uses "ID" as its value field except the investor-type case, which reads straight from
        /// SQL. After binding, a SqlDataReader source is closed, because DataBind has already
        /// turned its rows into list items.
        /// </summary>
        bool FillDropDown(ref System.Web.UI.WebControls.DropDownList ddl, string valueIdentifier)
        {
            bool filled = true;
            ddl.DataValueField = "ID";
            switch (valueIdentifier)
            {
                case "CountryCode":
                    Countries cot = new Countries(MaskLanguage, false);
                    ddl.DataSource = cot;
                    ddl.DataTextField = "CountryName";
                    break;
                case "LanguageID":
                    Renmenex.ContentUpdate.Languages slanguages = new Renmenex.ContentUpdate.Languages();
                    slanguages.Load(0);
                    ddl.DataSource = slanguages;
                    ddl.DataTextField = "Name";
                    break;
                case "SalutationID":
                    Salutations sal = new Salutations(false, MaskLanguage);
                    ddl.DataSource = sal;
                    ddl.DataTextField = "SalutationSingular";
                    break;
                case "SalutationLongID":
                    SalutationsLong sall = new SalutationsLong(false, MaskLanguage);
                    ddl.DataSource = sall;
                    ddl.DataTextField = "SalutationLongSingular";
                    break;
                case "TitleID":
                    Titles tit = new Titles(MaskLanguage, false);
                    ddl.DataSource = tit;
                    ddl.DataTextField = "Titlename";
                    break;
                case "PositionID":
                    Positions pos = new Positions(MaskLanguage, false);
                    ddl.DataSource = pos;
                    ddl.DataTextField = "Positionname";
                    break;
                case "JobID":
                    Jobs job = new Jobs(MaskLanguage, false);
                    ddl.DataSource = job;
                    ddl.DataTextField = "Jobname";
                    break;
                case "BranchID":
                    Branches bra = new Branches(MaskLanguage, false);
                    ddl.DataSource = bra;
                    ddl.DataTextField = "Branchname";
                    break;
                case "EmployeeID":
                    EmployeeNumbers emnum = new EmployeeNumbers();
                    ddl.DataSource = emnum;
                    ddl.DataTextField = "Employees";
                    break;
                case "DepartementID":
                    Departments dep = new Departments(MaskLanguage, false);
                    ddl.DataSource = dep;
                    ddl.DataTextField = "DepartmentName";
                    break;
                case "SexID":
                    Sexes sx = new Sexes(MaskLanguage, false);
                    ddl.DataSource = sx;
                    ddl.DataTextField = "SexName";
                    break;
                case "MaritalStatusID":
                    MaritalStates mst = new MaritalStates(MaskLanguage, false);
                    ddl.DataSource = mst;
                    ddl.DataTextField = "MaritalStatusName";
                    break;
                case "MailFormatID":
                    MailFormats mf = new MailFormats(false);
                    ddl.DataSource = mf;
                    ddl.DataTextField = "MailFormatName";
                    break;
                case "ContactStatus":
                    ContactStates cs = new ContactStates(MaskLanguage);
                    ddl.DataSource = cs;
                    ddl.DataTextField = "ContactStatusName";
                    ddl.SelectedIndex = 2;
                    break;

                //Address Regions

                case "adrRegionID":
                    Regions regs = new Regions(MaskLanguage, false);
                    ddl.DataSource = regs;
                    ddl.DataTextField = "RegionName";
                    break;


                case "adrDistrictID":
                    Districts dists = new Districts(MaskLanguage, false);
                    ddl.DataSource = dists;
                    ddl.DataTextField = "DistrictName";
                    break;

                case "adrSupplementID1":
                    // The third constructor argument selects which of the four supplement lists is
                    // loaded.
                    Supplements supps1 = new Supplements(MaskLanguage, false, 1);
                    ddl.DataSource = supps1;
                    ddl.DataTextField = "SupplementName";
                    break;
                case "adrSupplementID2":
                    Supplements supps2 = new Supplements(MaskLanguage, false, 2);
                    ddl.DataSource = supps2;
                    ddl.DataTextField = "SupplementName";
                    break;

                case "adrSupplementID3":
                    Supplements supps3 = new Supplements(MaskLanguage, false, 3);
                    ddl.DataSource = supps3;
                    ddl.DataTextField = "SupplementName";
                    break;

                case "adrSupplementID4":
                    Supplements supps4 = new Supplements(MaskLanguage, false, 4);
                    ddl.DataSource = supps4;
                    ddl.DataTextField = "SupplementName";
                    break;
                case "InvestorTypeID":
                    SqlDataReader dr = null;
                    // The columns are aliased to id and text, so the text and value fields below
                    // are switched to those names. MaskLanguage is an int, so only a number is
                    // placed in the query.
                    string sqlInvestorType = string.Format("Select InvestorType_Id as id, LTRIM(Rtrim(InvestorType)) as text " +
                                              " From NL_InvestorType " +
                                              " Where status = 1 AND fk_language_id = {0} " +
                                              "  Order By InvestorType ASC",
                                              MaskLanguage);
                    dr = DB.ExecuteReader(sqlInvestorType);
                    ddl.DataSource = dr;
                    ddl.DataTextField = "text";
                    ddl.DataValueField = "id";
                    break;

                default:
                    filled = false;
                    break;

            }

            if (filled)
            {
                ddl.DataBind();
                if (ddl.DataSource is SqlDataReader)
                {
                    try
                    {
                        ((SqlDataReader)ddl.DataSource).Close();
                    }
                    catch (Exception) { }
                }
            }
            return filled;
        }

        /// <summary>
        /// Reloads the contact from SelectedContactId. An empty or "0" id means no contact was
        /// chosen or none was found, and nothing is changed. On success the status becomes "99",
        /// the old-address record selected in the grid is deleted, and the stored id is cleared.
        /// CleanUp runs in both cases and returns the page to step 1.
        /// </summary>
        protected void btnAccept_Click(object sender, EventArgs e)
        {            

            Contact oContact = new Contact(SelectedContactId.ToString());
            if (oContact.ContactID != String.Empty && oContact.ContactID != "0")
            {
                oContact.ContactStatus = "99";
                oContact.Update();
                DeleteTheSelectedOldAddress();
                SelectedContactId = 0;
                ShowMessageLabel(CULabelling.getString("AcceptChangeSuccess"));
            }
            else
            {
                ShowErrorLabel(CULabelling.getString("AcceptChangeFailed"));
            }
            CleanUp();
        }
        /// <summary>
        /// Deletes only the selected old-address record and leaves the contact untouched. An
        /// exception, for example when no grid row is selected, counts as failure. On failure
        /// CleanUp is skipped, so the current step stays on screen.
        /// </summary>
        protected void btnDeny_Click(object sender, EventArgs e)
        {
            bool success = true;
            try
            {
                success = DeleteTheSelectedOldAddress();
            }
            catch
            {
                 success = false;
            }
            if (success)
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
        /// SelectedDataKey is null when no row is selected, so this throws in that case.
        /// btnDeny_Click catches it; btnAccept_Click does not.
        /// </summary>
        private bool DeleteTheSelectedOldAddress()
        {
            int id = (int)GridViewContactMutationsToApprove.SelectedDataKey.Value;
            return new OldAddress().Delete(id);

        }

        /// <summary>
        /// Discards the current selection and returns to step 1 without deleting anything.
        /// </summary>
        protected void btnCancel_Click(object sender, EventArgs e)
        {
            CleanUp();
        }
        /// <summary>
        /// Header labels start at cell 1 because column 0 holds the select link, and their order
        /// must match the grid's columns. Each branch swallows errors, so a missing cell or control
        /// keeps its default text.
        /// </summary>
        protected void GridViewContactMutationsToApprove_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            switch (e.Row.RowType)
            {
                case DataControlRowType.Header:
                    try
                    {
                        int i = 1;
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
                        (e.Row.Cells[0].Controls[0] as LinkButton).Text = CULabelling.getString("SelectLabel");
                    }
                    catch { }
                    break;
                case DataControlRowType.EmptyDataRow:
                    try
                    {
                        (e.Row.Cells[0].FindControl("NoChangesToApproveLabel")as Label).Text = CULabelling.getString("NoPendingChanges");
                    }
                    catch { }
                    break;
            }
        }

        /// <summary>
        /// SelectedValue is the row's data key. If it is not an int, -1 is passed on as the history
        /// id.
        /// </summary>
        protected void GridViewContactMutationsToApprove_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (GridViewContactMutationsToApprove.SelectedIndex > -1)
            {
                loadDataIntoSearch((GridViewContactMutationsToApprove.SelectedValue as int?) ?? -1);
                
            }
            else
            {
                searchPart.Visible = false;
            }
        }

        /// <summary>
        /// Stores the id before building the change, so accepting acts on the same contact the
        /// comparison shows.
        /// </summary>
        protected void loadDataToCompare(int contactId)
        {
            SelectedContactId = contactId;
            DisplayedPCC = new PendingContactChange(contactId);
        }

        /// <summary>
        /// The grid key is used as a contact-history id for two lookups. One gets the requesting
        /// contact's username, and the other loads the old-address record that seeds the search
        /// fields.
        /// </summary>
        protected void loadDataIntoSearch(int contactHistoryID)
        {
            Renmenex.Contact.Contact contact = Renmenex.Contact.Contact.GetNewContactRequestFromContactHistory(contactHistoryID);
            OldAddress oAdress = new OldAddress();
            DisplaySearch(oAdress.Load(contactHistoryID), contact.Username);
        }
        /// <summary>
        /// The search part is shown even when no old address was found; in that case the fields and
        /// the comment keep their previous values.
        /// </summary>
        protected void DisplaySearch(IOldAddressData oAddress, string username)
        {
            searchPart.Visible = true;
            if (oAddress == null) return;
            searchAddress.SetFieldsToOriginalSearchValues(oAddress, username);
            DisplayComment(oAddress.comment);        
        }

        /// <summary>
        /// An empty or null comment hides the comment area and clears the text box, so no comment
        /// from an earlier selection stays visible.
        /// </summary>
        protected void DisplayComment(string comment)
        {
            if (String.IsNullOrEmpty(comment))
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

        #endregion

        #region Comparision-Table
        /// <summary>
        /// Moves to step 2 by binding the repeater to DisplayedPCC's values and hiding the request
        /// grid, so DisplayedPCC must be loaded first.
        /// </summary>
        protected void DisplayComparision()
        {
            ActiveStep = 2;
            ComparisionTable.Visible = true;
            RepeaterComparisionValues.DataSource = DisplayedPCC.ValueList;
            RepeaterComparisionValues.DataBind();
            GridViewContactMutationsToApprove.Visible = false;
        }
        /// <summary>
        /// Back to step 1: hides the comparison and shows the request grid again.
        /// </summary>
        protected void HideComparison()
        {
            ActiveStep = 1;
            ComparisionTable.Visible = false;
            GridViewContactMutationsToApprove.Visible = true;
        }

        /// <summary>
        /// Fills one comparison row with the property's localized name and its requested value,
        /// shown according to ControlType. Dropdown values are stored as ids, so a temporary list
        /// is filled through FillDropDown and the matching item's text is shown. For example, a
        /// requested value of 3 for SalutationID shows the salutation whose ID is 3. An id that is
        /// not in the list leaves the label unchanged. Header and footer items are skipped.
        /// </summary>
        protected void RepeaterComparisionValues_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            if (e.Item.ItemType == ListItemType.AlternatingItem
               || e.Item.ItemType == ListItemType.Item)
            {
                PendingContactChange.PendingContactChangeValue pccvalue = e.Item.DataItem as PendingContactChange.PendingContactChangeValue;
                Label lblLabelName = e.Item.FindControl("Label") as Label;

                Label label = e.Item.FindControl("LabelForChangeRequestValue") as Label;
                CheckBox chbox = e.Item.FindControl("CheckboxForChangeRequestValue") as CheckBox;

                // The hidden field keeps the property identifier with each row so that the row can
                // be identified on postback.
                HiddenField identifier = e.Item.FindControl("ItemIdentifier") as HiddenField;

                identifier.Value = pccvalue.valueInformation.LabelIdentifier;
                lblLabelName.Text = LocRM.GetString(pccvalue.valueInformation.LabelIdentifier);
                if (pccvalue.valueInformation.ControlType == PendingContactChange.ControlTypeToEdit.DropDown)
                {
                    System.Web.UI.WebControls.DropDownList ddl = new DropDownList();
                    if (FillDropDown(ref ddl, pccvalue.valueInformation.LabelIdentifier))
                    {
                        try
                        {
                            System.Web.UI.WebControls.ListItem item = ddl.Items.FindByValue(pccvalue.valueChangeRequest.ToString());
                            if (item != null)
                                label.Text = item.Text;
                        }
                        catch (Exception) { }
                    }
                }
                else if (pccvalue.valueInformation.ControlType == PendingContactChange.ControlTypeToEdit.Checkbox)
                {
                    label.Visible = false;
                    chbox.Visible = true;
                    try
                    {
                        // Convert.ToBoolean accepts "true"/"false" strings and numbers; anything
                        // else throws, and the catch shows the box unchecked.
                        chbox.Checked = Convert.ToBoolean(pccvalue.valueChangeRequest);
                    }
                    catch (Exception) { chbox.Checked = false; }
                }
                else if (pccvalue.valueInformation.ControlType == PendingContactChange.ControlTypeToEdit.Textbox)
                {
                    try
                    {
                        // A null requested value throws on ToString, and the label keeps its
                        // template text.
                        label.Text = pccvalue.valueChangeRequest.ToString();
                    }
                    catch (Exception) { }
                }
                else if (pccvalue.valueInformation.ControlType == PendingContactChange.ControlTypeToEdit.NotEditable)
                {
                    try
                    {
                        label.Text = pccvalue.valueChangeRequest.ToString();
                    }
                    catch (Exception) { }
                }
                else { }
            }
        }
        #endregion

        #region clean up
        /// <summary>
        /// Rebinds the grid so it reflects the current data after an accept or deny, then returns
        /// to step 1 with the search and comparison areas hidden.
        /// </summary>
        protected void CleanUp()
        {          
            ActiveStep = 1;
            GridViewContactMutationsToApprove.DataBind();
            GridViewContactMutationsToApprove.Visible = true;
            searchPart.Visible = false;
            ComparisionTable.Visible = false;
            
        }

        #endregion

        #region StepCounter
        /// <summary>
        /// A missing or non-int ViewState entry reads as 1, the first step.
        /// </summary>
        private int ActiveStep
        {
            get { 
                object activeStepObj = ViewState["ActiveStep"];
                try
                {
                    return (int)activeStepObj;
                }
                catch (Exception) { return 1; }
            }
            set { ViewState["ActiveStep"] = value; }
        }

        private const int TotalSteps = 2;

        /// <summary>
        /// Produces text such as "Step 2/2: …" from the labelled word, the active step, TotalSteps
        /// and that step's description. Any step other than 2 uses the step-1 description.
        /// </summary>
        private String TextForStepIndicator
        {
            get
            {
                string step = CULabelling.getString("Step");
                string stepText = "";
                switch (ActiveStep)
                {
                    default:
                        stepText = CULabelling.getString("StepDescription_SelectChangeToCheckAndFindContact");
                        break;
                    case 2:
                        stepText = CULabelling.getString("StepDescription_CheckAndDeleteContact");
                        break;
                }
                return String.Format("{0} {1}/{2}: {3}", step, ActiveStep, TotalSteps, stepText);
            }
        }
        #endregion



    }
}
