/*
 * Builds a filter page for offer statistics and turns the chosen filters into a query string for
 * showreport.aspx. Page_Load works out the UI language, then fills the labels and the three lists
 * on the first request only. Each list gets a leading "All" item with value "0".
 * GenerateButton_Click reads the origin, the selected status and responsible items and the
 * optional dates, then redirects. For every filter, "0" means no restriction.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

public class Offert_Overview : System.Web.UI.Page
{
    protected Renmenex.Labelling.Labelling CULabelling;
    protected int MaskLanguage;
    protected HtmlHead Head1;
    protected HtmlForm Form1;
    protected HtmlGenericControl TitleLabel;
    protected HtmlAnchor Tab1;
    protected HtmlTableCell Tab2;
    protected HtmlGenericControl TitlePartLabel;
    protected ValidationSummary summary;
    protected HtmlGenericControl OriginRow;
    protected HtmlGenericControl OriginLabel;
    protected DropDownList OriginDropDown;
    protected HtmlGenericControl StatusLabel;
    protected ListBox StatusFieldsList;
    protected HtmlGenericControl ResponsibleLabel;
    protected ListBox UserFieldsList;
    protected CheckBox FromCheckBox;
    protected HtmlGenericControl DateFromLabel;
    protected TextBox DatumTextBox;
    protected CustomValidator cusvDateFrom;
    protected CheckBox ToCheckBox;
    protected HtmlGenericControl DateToLabel;
    protected TextBox DateToTextBox;
    protected CustomValidator cusvDateTo;
    protected Button GenerateButton;
    protected HtmlGenericControl ContainerInfoPanel;
    
    protected void Page_Load(object sender, EventArgs e)
    {
        // The language defaults to 0 and stays 0 when reading the identity's UI language throws,
        // because the empty catch swallows the exception.
        MaskLanguage = 0;
        try
        {
            MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
        }
        catch
        {
        }
        CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
        // Labels and list items are built only on the first request. Postbacks do not rebuild them
        // here, so the click handler works on what the controls carry over from that request.
        if (!IsPostBack)
        {
            Labelling();
            InitList();
        }
    }
    private void Labelling()
    {
        Page.Title = CULabelling.getString("RenmenexReportLabel");
        ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");
        TitleLabel.InnerText = CULabelling.getString("StatisticsLabel");
        // link
        Tab1.InnerText = CULabelling.getString("ActivityLabel");
        // Tab1 links to the activity overview. Tab2 is a plain table cell that only names the
        // current offer section.
        Tab1.Attributes.Add("href", "activity_overview.aspx");
        // Offert Bereich
        Tab2.InnerText = CULabelling.getString("OfferLabel");
        // title line
        TitlePartLabel.InnerText = CULabelling.getString("OfferLabel");
        OriginLabel.InnerText = CULabelling.getString("OriginLabel");
        StatusLabel.InnerText = CULabelling.getString("StatusLabel");
        ResponsibleLabel.InnerText = CULabelling.getString("ResponsibleLabel");
        DateFromLabel.InnerText = CULabelling.getString("DateFromLabel");
        DateToLabel.InnerText = CULabelling.getString("DateToLabel");
        GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");

        cusvDateFrom.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
        cusvDateTo.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
    }
   
    private void InitList()
    {
        // Offert Status ------------------------------------
        Renmenex.Contact.ActivityStatus Status = new Renmenex.Contact.ActivityStatus(MaskLanguage);

        StatusFieldsList.Items.Clear();
        // Clear runs first and AppendDataBoundItems is true, so DataBind adds the bound items to
        // an empty list, and "All" is inserted in front of them afterwards.
        StatusFieldsList.AppendDataBoundItems = true;
        StatusFieldsList.DataSource = Status;
        StatusFieldsList.DataTextField = "ActivityStatusName";
        StatusFieldsList.DataValueField = "ID";
        StatusFieldsList.DataBind();

        // "All" goes to index 0 with value "0". With SelectedIndex -1 nothing is selected, and the
        // click handler sends "0" in that case too.
        StatusFieldsList.Items.Insert(0, CULabelling.getString("AllLabel"));
        StatusFieldsList.Items[0].Value = "0";
        StatusFieldsList.SelectedIndex = -1;

        // Responsibles / Bearbeiter  -------------------------------------

        Renmenex.Contact.Responsibles Responsibles = new Renmenex.Contact.Responsibles(true, 
            Int32.Parse(Renmenex.ContentUpdate.Utility.GetSettingValue("CompanyID")));

        // The Responsibles source takes the CompanyID setting through Int32.Parse, which throws
        // unless the setting holds integer text.
        UserFieldsList.Items.Clear();
        UserFieldsList.AppendDataBoundItems = true;
        UserFieldsList.DataSource = Responsibles;
        UserFieldsList.DataTextField = "UserName";
        UserFieldsList.DataValueField = "ID";
        UserFieldsList.DataBind();

        UserFieldsList.Items.Insert(0, CULabelling.getString("AllLabel"));
        UserFieldsList.Items[0].Value = "0";

        // The current contact is preselected. When its id can't be read, "-1" goes to
        // LoadListIndex, which finds no item for it and leaves nothing selected.
        string strID;
        try
        {
            strID = Renmenex.ContentUpdate.Identity.ContactId.ToString();
        }
        catch
        {
            strID = "-1";
        }
        LoadListIndex(UserFieldsList, strID);

        // Requests Type / Offert Origin  --------------------------------

        Renmenex.Contact.OffertTypes OfferOrigin = new Renmenex.Contact.OffertTypes(MaskLanguage);

        OriginDropDown.Items.Clear();
        OriginDropDown.AppendDataBoundItems = true;
        OriginDropDown.DataSource = OfferOrigin;
        OriginDropDown.DataTextField = "OffertTypeName";
        OriginDropDown.DataValueField = "ID";
        OriginDropDown.DataBind();

        OriginDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
        OriginDropDown.Items[0].Value = "0";
        OriginDropDown.SelectedIndex = -1;

        // hide requests type list if less then 2 options

        if (OfferOrigin.Count <= 1)
        {
            // With zero or one origin type the list would hold only "All" and at most one option,
            // so its row is hidden.
            OriginRow.Visible = false;
        }

    }
    /// <summary>
    /// Clears any earlier selection and selects the item with the given value, so a multi-select
    /// list ends with only that item selected. Null, empty and "0" are skipped, which leaves the
    /// selection as it was. When no item has the value, FindByValue returns null, the Selected
    /// access throws, and the catch leaves nothing selected.
    /// </summary>
    private void LoadListIndex(ListBox listBox, string selectedValue)
    {
        if (selectedValue != "" && selectedValue != null && selectedValue != "0")
        {
            try
            {
                listBox.SelectedIndex = -1;
                listBox.Items.FindByValue(selectedValue).Selected = true;
            }
            catch
            {
                listBox.SelectedIndex = -1;
            }
        }
    }

    protected void GenerateButton_Click(object sender, EventArgs e)
    {
        string strRequestType = OriginDropDown.SelectedValue;


        // Creating Responsible ID that should be send -------------------------------
        string strUserID = "0";
        bool bolFirstResponsibleId = false;

        // Joins the selected values with "|", so selecting 3 and 7 gives "3|7". A selected "All"
        // (value "0") collapses the result to "0" and stops the loop. Because "All" is at index 0,
        // "All" together with 3 also yields "0". With nothing selected, the default "0" stays.
        for (int i = 0; i < UserFieldsList.Items.Count; i++)
        {
            if (Convert.ToString(UserFieldsList.Items[i].Selected) == "True")
            {
                if (!bolFirstResponsibleId)
                {
                    strUserID = UserFieldsList.Items[i].Value;
                    bolFirstResponsibleId = true;
                }
                else
                {
                    strUserID = strUserID + "|" + UserFieldsList.Items[i].Value;
                }
                if (UserFieldsList.Items[i].Value == "0")
                {
                    strUserID = "0";
                    break;
                }
            }
        }

        // Creating Status ID that should be send -----------------------------------
        string strStatusID = "0";
        bool bolFirstStatusId = false;

        // Same joining rule as the responsible loop, applied to status ids.
        for (int i = 0; i < StatusFieldsList.Items.Count; i++)
        {
            if (Convert.ToString(StatusFieldsList.Items[i].Selected) == "True")
            {
                if (!bolFirstStatusId)
                {
                    strStatusID = StatusFieldsList.Items[i].Value;
                    bolFirstStatusId = true;
                }
                else
                {
                    strStatusID = strStatusID + "|" + StatusFieldsList.Items[i].Value;
                }
                if (StatusFieldsList.Items[i].Value == "0")
                {
                    strStatusID = "0";
                    break;
                }
            }
        }

        // Bulding URL for report -----------------------------------------------
        string strUrl = "?report=cr_offert_list";
        strUrl = strUrl + "&status=" + strStatusID;
        strUrl = strUrl + "&responsible=" + strUserID;

        strUrl = strUrl + "&origin=" + OriginDropDown.SelectedValue;

        // Sprache einbinden
        strUrl = strUrl + "&lang=" + 0;

        // A date bound is sent only when its box is ticked and its text is not empty. Otherwise it
        // goes as "0", so a ticked but empty box also means no bound.
        if (ToCheckBox.Checked == true && DateToTextBox.Text != "")
        {
            strUrl = strUrl + "&to=" + DateToTextBox.Text;
        }
        else
        {
            strUrl = strUrl + "&to=" + 0;
        }

        if (FromCheckBox.Checked == true && DatumTextBox.Text != "")
        {
            strUrl = strUrl + "&from=" + DatumTextBox.Text;
        }
        else
        {
            strUrl = strUrl + "&from=" + 0;
        }



        // The path is relative, so it resolves against this page's folder.
        Response.Redirect("showreport.aspx" + strUrl);
    }
}
