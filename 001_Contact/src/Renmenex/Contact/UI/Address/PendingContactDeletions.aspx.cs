/*
 * Drives a two-step Web Forms page for reviewing pending contact deletion requests. A grid lists
 * the requests, and selecting a row loads a PendingContactChange. Its values are then shown in a
 * repeater, where accept and deny buttons apply or reject the deletion. ViewState carries the
 * selected contact id, the loaded change and the active step across postbacks. Page_Load prepares
 * the labelling in the user's UI language before anything reads captions. Page_PreRender writes
 * the step indicator after the event handlers of the same request have moved ActiveStep.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Renmenex.Contact.UI.Address.controls;
using System.Runtime.Serialization.Json;
using Renmenex.ContentUpdate;
using System.Data.SqlClient;
using System.Web.UI.WebControls.WebParts;
using Renmenex.Contact;
using System.Xml.Serialization;
using System.Data;
using Renmenex.Shop;

namespace Renmenex.Contact.UI.Address
{
    public partial class PendingContactDeletions : System.Web.UI.Page
    {
        /// <summary>
        /// Used only as the denominator in the step indicator text, so it must match the number of
        /// cases handled in TextForStepIndicator.
        /// </summary>
        private const int TotalSteps = 2;
        /// <summary>
        /// Stays null when the identity lookup in Page_Load throws, in which case MaskLanguage
        /// yields language 0.
        /// </summary>
        private int? _maskLanguage = null;
        /// <summary>
        /// CULabelling is built from the numeric language and supplies most captions, while LocRM
        /// is built from the same language as a string and is used only for property captions in
        /// the repeater.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        protected Labelling LocRM;
        private int? userID;

        private int MaskLanguage
        {
            get { return _maskLanguage.GetValueOrDefault(0); }
        }

        /// <summary>
        /// Backed by ViewState so it survives postbacks; it reads 0 until a row has been selected,
        /// and the cast relies on the setter being the only writer of this key.
        /// </summary>
        public int SelectedContactId
        {
            get 
            {
                if (ViewState["SelectedContactId"] == null)
                    return 0; 
                else 
                    return (int)ViewState["SelectedContactId"]; 
            }
            set { ViewState["SelectedContactId"] = value; }
        }

        /// <summary>
        /// Kept in ViewState so the accept and deny postbacks act on the change loaded by an
        /// earlier selection; the ViewState formatter must be able to serialize
        /// PendingContactChange. It returns null when nothing has been stored.
        /// </summary>
        public PendingContactChange DisplayedPCC
        {
            get
            {
                return ViewState["DisplayedPCC"] as PendingContactChange;
            }
            set { ViewState["DisplayedPCC"] = value; }
        }

        /// <summary>
        /// Runs on every request, including postbacks. Message labels are cleared first because
        /// their text would otherwise persist through ViewState into the next response.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            HideMessageLabels();

            // Any exception is swallowed, so an unavailable identity silently falls back to
            // language 0.
            try { _maskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId; }
            catch { }

            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            LocRM = new Labelling(MaskLanguage.ToString());
            Labelling();

            userID = Renmenex.ContentUpdate.Identity.ContactId;

            Renmenex.ContentUpdate.User user = new Renmenex.ContentUpdate.User();
            // GetValueOrDefault passes 0 when the identity has no contact id.
            user.Load(userID.GetValueOrDefault(0));

            //TabBar setzen
            Address.AddressTabBar(BarWithTabs, CULabelling, Request.QueryString["ContactID"]);
            // When the labelling has no text for the key, the key itself is used as the caption to
            // select the tab.
            BarWithTabs.SetSelectedTabBasedOnCaption(string.IsNullOrEmpty(CULabelling.getString("PendingContactDeletionsLabel")) ? "PendingContactDeletionsLabel" : CULabelling.getString("PendingContactDeletionsLabel"));

            // Returning false from the confirm dialog cancels the postback, so btnAccept_Click
            // only runs when the user confirms. The question text is inserted between single
            // quotes as it stands.
            btnAccept.OnClientClick = string.Format("return confirm('{0}')", ReallyAcceptChangesQuestion);
        }

        /// <summary>
        /// PreRender comes after postback event handlers, so the indicator reflects the step set by
        /// selection, cancel, accept or deny in this same request.
        /// </summary>
        protected void Page_PreRender(object sender, EventArgs e)
        {
            LblStepIndicator.Text = TextForStepIndicator;
        }



        protected string ReallyAcceptChangesQuestion { get { return CULabelling.getString("ReallyAcceptChangesQuestion"); } }

        private void Labelling()
        {
            //Überschrift
            TitleLabel.InnerText = CULabelling.getString("UserManagementLabel");
            LblPropertyName.Text = CULabelling.getString("PropertyNameLabel");

            btnDeny.Text = CULabelling.getString("DenyChanges");
            btnAccept.Text = CULabelling.getString("AcceptChanges");
            btnCancel.Text = CULabelling.getString("CancelButton");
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

        /// <summary>
        /// fills a dropdown with values from the database
        /// </summary>
        /// <param name="ddl">dropdown that you want to fill</param>
        /// <param name="valueIdentifier">id under which the search-string for the values is stored in this class</param>
        private bool FillDropDown(ref DropDownList ddl, string valueIdentifier)
        {
            bool hasTheValueIdentifierBeenUsed = true;
            // Default value column for every source except the investor type query, which
            // overrides it with its own alias.
            ddl.DataValueField = "ID";
            switch (valueIdentifier)
            {
                case "CountryCode":
                    ddl.DataSource = new Countries(MaskLanguage, false);
                    ddl.DataTextField = "CountryName";
                    break;
                case "LanguageID":
                    Languages la = new Languages();
                    la.Load(0);
                    ddl.DataSource = la;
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
                    // Set before DataBind; the repeater caller only looks items up by value, so
                    // this preselection does not affect the text it shows.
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
                    SqlDataReader sqlr_InvestorType = null;
                    // Selects active investor types for the current language with trimmed names,
                    // sorted by name. The columns are aliased to id and text, which is why both
                    // data fields are reassigned below.
                    string strInvestorType = string.Format
                    (@"Select InvestorType_Id as id, LTRIM(Rtrim(InvestorType)) as text
							 From NL_InvestorType
							 Where status = 1
							 AND fk_language_id = {0}
							 Order By InvestorType ASC", MaskLanguage);
                    sqlr_InvestorType = DB.ExecuteReader(strInvestorType);
                    ddl.DataSource = sqlr_InvestorType;
                    ddl.DataTextField = "text";
                    ddl.DataValueField = "id";
                    break;
                default:
                    hasTheValueIdentifierBeenUsed = false;
                    break;
            }
            if (hasTheValueIdentifierBeenUsed)
            {
                ddl.DataBind();
                // A SqlDataReader is consumed by DataBind and is closed here; errors on close are
                // ignored. The other sources are collections and need no closing.
                if (ddl.DataSource is SqlDataReader)
                {
                    try { (ddl.DataSource as SqlDataReader).Close(); }
                    catch (Exception) { }
                }
            }
            return hasTheValueIdentifierBeenUsed;
        }

        /// <summary>
        /// Returns to the request list without applying or denying anything.
        /// </summary>
        protected void btnCancel_Click(object sender, EventArgs e)
        {
            CleanUp();
        }

        /// <summary>
        /// Translates grid captions. Header cells start at index 1 because cell 0 holds the select
        /// command. Any exception, such as fewer cells than expected or a missing control, is
        /// swallowed so the row renders with its default text.
        /// </summary>
        protected void GridViewContactDeletionsToApprove_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            switch (e.Row.RowType)
            {
                case DataControlRowType.Header:
                    try
                    {
                        int headerCellCounter = 1;
                        // Assigns six captions to cells 1 through 6, in the order of the grid's
                        // columns.
                        e.Row.Cells[headerCellCounter++].Text = CULabelling.getString("LastNameLabel");
                        e.Row.Cells[headerCellCounter++].Text = CULabelling.getString("FirstNameLabel");
                        e.Row.Cells[headerCellCounter++].Text = CULabelling.getString("EmailLabel");
                        e.Row.Cells[headerCellCounter++].Text = CULabelling.getString("PhoneLabel");
                        e.Row.Cells[headerCellCounter++].Text = CULabelling.getString("CityLabel");
                        e.Row.Cells[headerCellCounter++].Text = CULabelling.getString("ModifiedLabel");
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
        /// Values[0] and Values[1] of the data key are taken as contact id and history id, so their
        /// order must match the grid's DataKeyNames. Any failure while loading shows a fixed
        /// English message instead of a labelled one.
        /// </summary>
        protected void GridViewContactDeletionsToApprove_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (GridViewContactDeletionsToApprove.SelectedIndex > -1)
            {
                try
                {
                    Control ctrl = GridViewContactDeletionsToApprove.Rows[GridViewContactDeletionsToApprove.SelectedIndex].FindControl("_CUB_log_NL_CONTACT_id");
                    int selectedContactId = (int)GridViewContactDeletionsToApprove.SelectedDataKey.Values[0];
                    int currentContactHistoryId = (int)GridViewContactDeletionsToApprove.SelectedDataKey.Values[1];
                    loadDataToCompare(selectedContactId, currentContactHistoryId); //id, currentContactHistoryId
                    DisplayComparision();
                    // Only the text is cleared; visibility was already reset by HideMessageLabels
                    // at page load.
                    LabelError.Text = "";
                }
                catch { ShowErrorLabel("Couldn't load the contact. Probably it is already deleted."); }
            }
            else
            {
                HideComparison();
            }
        }

        /// <summary>
        /// Both the id and the constructed change go into ViewState, so later postbacks can use
        /// them without re-reading the grid.
        /// </summary>
        protected void loadDataToCompare(int contactId, int contactLogId)
        {
            SelectedContactId = contactId;
            DisplayedPCC = new PendingContactChange(contactId, contactLogId);
        }

        /// <summary>
        /// Switches to step 2 and binds the repeater to the change's values. The grid and the
        /// comparison table are never visible at the same time.
        /// </summary>
        protected void DisplayComparision()
        {
            ActiveStep = 2;
            ComparisionTable.Visible = true;
            RepeaterComparisionValues.DataSource = DisplayedPCC.ValueList;
            RepeaterComparisionValues.DataBind();

            GridViewContactDeletionsToApprove.Visible = false;
        }

        protected void HideComparison()
        {
            ActiveStep = 1;
            ComparisionTable.Visible = false;

            GridViewContactDeletionsToApprove.Visible = true;
        }

        /// <summary>
        /// Header, footer and separator items are skipped; only data items carry a
        /// PendingContactChangeValue.
        /// </summary>
        protected void RepeaterComparisionValues_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            if (e.Item.ItemType == ListItemType.AlternatingItem || e.Item.ItemType == ListItemType.Item)
            {
                PendingContactChange.PendingContactChangeValue val = (PendingContactChange.PendingContactChangeValue)e.Item.DataItem;

                Label PropertyCaption = (Label)e.Item.FindControl("Label");
                Label LabelForChangeRequestedValue = (Label)e.Item.FindControl("LabelForChangeRequestValue");
                CheckBox CheckBoxForChangeRequestedValue = (CheckBox)e.Item.FindControl("CheckboxForChangeRequestValue");
                HiddenField hfNameOfField = (HiddenField)e.Item.FindControl("ItemIdentifier");

                // Stores the label identifier so a postback can tell which property this row
                // shows.
                hfNameOfField.Value = val.valueInformation.LabelIdentifier;
                //Property Name
                PropertyCaption.Text = LocRM.GetString(val.valueInformation.LabelIdentifier);

                switch (val.valueInformation.ControlType)
                {
                    case PendingContactChange.ControlTypeToEdit.DropDown:
                        // This list is never added to the page. It is filled only to map the
                        // requested id to its display text; for example, a requested value of 3
                        // under "TitleID" shows the text of the Titles entry whose ID is 3. If no
                        // item matches, the label keeps its template text.
                        DropDownList ddlValueChangeRequest = new DropDownList();
                        if (FillDropDown(ref ddlValueChangeRequest, val.valueInformation.LabelIdentifier))
                        {
                            try
                            {
                                ListItem li = ddlValueChangeRequest.Items.FindByValue(val.valueChangeRequest.ToString());
                                if (li != null)
                                    LabelForChangeRequestedValue.Text = li.Text;
                            }
                            catch (Exception) { }
                        }
                        break;
                    case PendingContactChange.ControlTypeToEdit.Checkbox:
                        LabelForChangeRequestedValue.Visible = false;
                        CheckBoxForChangeRequestedValue.Visible = true;
                        // Convert.ToBoolean throws for strings other than "True" or "False" (in
                        // any case), and such values show as unchecked.
                        try { CheckBoxForChangeRequestedValue.Checked = Convert.ToBoolean(val.valueChangeRequest); }
                        catch (Exception) { CheckBoxForChangeRequestedValue.Checked = false; }
                        break;
                    case PendingContactChange.ControlTypeToEdit.Textbox:
                        // A null requested value throws on ToString, and the catch leaves the
                        // label's template text in place.
                        try { LabelForChangeRequestedValue.Text = val.valueChangeRequest.ToString(); }
                        catch (Exception) { }
                        break;
                    // C# allows default before another case label; NotEditable still matches its
                    // own case and leaves the label untouched.
                    default:
                        try { LabelForChangeRequestedValue.Text = val.valueChangeRequest.ToString(); }
                        catch (Exception) { }
                        break;
                    case PendingContactChange.ControlTypeToEdit.NotEditable:
                        break;
                }
            }
        }

        /// <summary>
        /// Resets to step 1 and rebinds the grid so it lists the pending requests as its data
        /// source now returns them. DisplayedPCC and SelectedContactId are left as they were.
        /// </summary>
        protected void CleanUp()
        {
            ActiveStep = 1;
            GridViewContactDeletionsToApprove.DataBind();

            GridViewContactDeletionsToApprove.Visible = true;
            ComparisionTable.Visible = false;
        }

        /// <summary>
        /// On success the page returns to the list with a success message. On failure the
        /// comparison stays visible with an error, so the user can retry or cancel.
        /// </summary>
        protected void btnAccept_Click(object sender, EventArgs e)
        {
            if (DisplayedPCC.ApplyDeleteRequest())
            {
                CleanUp();
                ShowMessageLabel(CULabelling.getString("AcceptChangeSuccess"));
            }
            else
                ShowErrorLabel(CULabelling.getString("AcceptChangeFailed"));
        }
        protected void btnDeny_Click(object sender, EventArgs e)
        {
            if (DisplayedPCC.DenyDeleteRequest())
            {
                CleanUp();
                ShowMessageLabel(CULabelling.getString("DenyChangeSuccess"));
            }
            else
                ShowErrorLabel(CULabelling.getString("DenyChangeFailed"));
        }

        /// <summary>
        /// Unboxing throws when the key is absent or not an int, and the catch maps that to step 1.
        /// This makes step 1 the state of a fresh page.
        /// </summary>
        private int ActiveStep
        {
            get
            {
                var mode = ViewState["ActiveStep"];
                try
                {
                    return (int)mode;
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
        /// Produces text such as "Step 2/2: " followed by the step 2 description, where "Step"
        /// comes from the labelling. Any step other than 2 gets the step 1 description.
        /// </summary>
        private string TextForStepIndicator
        {
            get
            {
                string descShould = CULabelling.getString("Step");
                string stepDescription = "";
                switch (ActiveStep)
                {
                    case 1:
                    default:
                        stepDescription = CULabelling.getString("StepDescription_SelectChangeToCheckAndApprove");
                        break;
                    case 2:
                        stepDescription = CULabelling.getString("StepDescription_CheckAndDeleteContact");
                        break;
                }

                return string.Format("{0} {1}/{2}: {3}", descShould, ActiveStep, TotalSteps, stepDescription);
            }
        }



    }
}
