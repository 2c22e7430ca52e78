/*
 * Collects filter choices for three address reports and sends them as query parameters to
 * showreport.aspx. Page_Load resolves the UI language and, on a first request only, runs Labelling
 * for captions and InitList for the dropdown contents; both depend on MaskLanguage and CULabelling
 * being set first. On postback GenerateButton_Click maps the statistic choice to one of three
 * report codes, then appends status, language, date type, date range, postal code and supplements
 * s1 to s4 before redirecting. The supplement lists are bound but hidden, while the date-type list
 * is not hidden by this code.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.Labelling;
using Renmenex.Contact;
using Renmenex.ContentUpdate;

public class IND_BankIxberix_Contact_Address : System.Web.UI.Page
{
    /// <summary>
    /// Page-text captions; created fresh in Page_Load on every request before Labelling or InitList
    /// can use it.
    /// </summary>
    protected Renmenex.Labelling.Labelling CULabelling;
    /// <summary>
    /// Contact field captions; set only in Labelling, so they are unavailable on postbacks.
    /// </summary>
    protected Renmenex.Contact.Labelling DBLabelling;
    /// <summary>
    /// Language id used for captions, the status list and the supplement lists; it falls back to 0.
    /// </summary>
    protected int MaskLanguage;
    protected HtmlHead Head1;
    protected HtmlForm DeliveryOverviewForm;
    protected HtmlGenericControl TitleLabel;
    protected HtmlTableCell Tab1;
    protected HtmlGenericControl TitlePartLabel;
    protected ValidationSummary summary;
    protected HtmlGenericControl StatisticTypeLabel;
    protected DropDownList StatisticTypeDropDown;
    protected HtmlGenericControl StatusLabel;
    protected DropDownList StatusDropDown;
    protected HtmlGenericControl LanguageLabel;
    protected DropDownList LanguageDropDown;
    protected HtmlGenericControl PLZLabel;
    protected TextBox PLZTextBox;
    protected HtmlGenericControl SupplementID1Label;
    protected DropDownList SupplementID1DropDown;
    protected HtmlGenericControl SupplementID2Label;
    protected DropDownList SupplementID2DropDown;
    protected HtmlGenericControl SupplementID3Label;
    protected DropDownList SupplementID3DropDown;
    protected HtmlGenericControl SupplementID4Label;
    protected DropDownList SupplementID4DropDown;
    protected HtmlGenericControl DateLabel;
    protected DropDownList DateTypeDropDown;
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
        // Page language
        MaskLanguage = 0;
        // If reading the identity's language throws, the error is ignored and language 0 is used.
        try { MaskLanguage = Identity.UILanguageId; }
        catch { }
        CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

        // Runs only on the first request, because rebuilding on postback would clear the user's
        // dropdown choices before the click handler reads them.
        if (!IsPostBack)
        {
            Labelling();
            InitList();
        }
    }


    /// <summary>
    /// Captions come from CULabelling, and field names for postal code and supplements come from
    /// DBLabelling.
    /// </summary>
    private void Labelling()
    {
        this.Page.Title = CULabelling.getString("RenmenexReportLabel");
        ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");
        TitleLabel.InnerText = CULabelling.getString("StatisticsLabel");

        this.Tab1.InnerText = CULabelling.getString("IndividualReportsLabel");
        this.TitlePartLabel.InnerText = CULabelling.getString("IndividualReportsLabel");
        this.StatusLabel.InnerText = CULabelling.getString("StatusLabel");
        this.LanguageLabel.InnerText = CULabelling.getString("LanguageLabel");
        this.DateLabel.InnerText = CULabelling.getString("DateLabel");
        this.DateFromLabel.InnerText = CULabelling.getString("DateFromLabel");
        this.DateToLabel.InnerText = CULabelling.getString("DateToLabel");
        this.StatisticTypeLabel.InnerText = CULabelling.getString("StatisticsLabel");
        this.GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");

        // The contact caption source is keyed by the language id as a string, for example "0".
        DBLabelling = new Renmenex.Contact.Labelling(this.MaskLanguage.ToString());
        this.PLZLabel.InnerText = DBLabelling.GetString("PostalCode");
        this.SupplementID1Label.InnerText = DBLabelling.GetString("adrSupplementID1");
        this.SupplementID2Label.InnerText = DBLabelling.GetString("adrSupplementID2");
        this.SupplementID3Label.InnerText = DBLabelling.GetString("adrSupplementID3");
        this.SupplementID4Label.InnerText = DBLabelling.GetString("adrSupplementID4");

        // The two date validators share one error message.
        this.cusvDateFrom.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
        this.cusvDateTo.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
    }

    /// <summary>
    /// Every bound list is cleared and set to AppendDataBoundItems, so entries inserted by hand
    /// stay next to the bound ones.
    /// </summary>
    private void InitList()
    {
        // Contact status list
        Renmenex.Contact.ContactStates objFilter = new Renmenex.Contact.ContactStates(this.MaskLanguage);

        this.StatusDropDown.Items.Clear();
        this.StatusDropDown.AppendDataBoundItems = true;
        this.StatusDropDown.DataSource = objFilter;
        this.StatusDropDown.DataTextField = "ContactStatusName";
        this.StatusDropDown.DataValueField = "ID";
        this.StatusDropDown.DataBind();
        // Inserted after DataBind at index 0, so "All" (value "0") appears first and is
        // preselected, and an untouched form sends status=0.
        this.StatusDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
        this.StatusDropDown.Items[0].Value = "0";
        this.StatusDropDown.Items[0].Selected = true;

        // Date Type list
        this.DateTypeDropDown.Items.Insert(0, CULabelling.getString("CreateDateLabel"));
        // Two date types are offered: "1" is preselected and sent as dtype=1 unless the user picks
        // "2".
        this.DateTypeDropDown.Items[0].Value = "1";
        this.DateTypeDropDown.Items[0].Selected = true;
        this.DateTypeDropDown.Items.Insert(1, CULabelling.getString("ModifiedDateLabel"));
        this.DateTypeDropDown.Items[1].Value = "2";
        
        // Newslettersprache Land Liste
        Renmenex.ContentUpdate.Languages objFilterLang = new Renmenex.ContentUpdate.Languages();
        // The languages are loaded with Load(0) and bound after "All" is inserted;
        // AppendDataBoundItems keeps "All" first with value "99", the lang value for an unchanged
        // form.
        objFilterLang.Load(0);
        this.LanguageDropDown.Items.Clear();
        this.LanguageDropDown.AppendDataBoundItems = true;
        this.LanguageDropDown.DataSource = objFilterLang;
        this.LanguageDropDown.DataTextField = "Name";
        this.LanguageDropDown.DataValueField = "ID";
        this.LanguageDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
        this.LanguageDropDown.Items[0].Value = "99";
        this.LanguageDropDown.Items[0].Selected = true;
        this.LanguageDropDown.DataBind();

        // Subkategorie Liste
        this.SupplementID1Label.Visible = false;
        this.SupplementID1DropDown.Visible = false; 
        // Each of the four hidden supplement lists is bound from Supplements with index 1 to 4;
        // the click handler still reads them, getting the first bound item or an empty string if a
        // list is empty.
        Renmenex.Contact.Supplements objFilterSupplementID1 = new Renmenex.Contact.Supplements(this.MaskLanguage, true, 1);
        this.SupplementID1DropDown.Items.Clear();
        this.SupplementID1DropDown.AppendDataBoundItems = true;
        this.SupplementID1DropDown.DataSource = objFilterSupplementID1;
        this.SupplementID1DropDown.DataTextField = "SupplementName";
        this.SupplementID1DropDown.DataValueField = "ID";
        this.SupplementID1DropDown.DataBind();

        this.SupplementID2Label.Visible = false;
        this.SupplementID2DropDown.Visible = false; 
        Renmenex.Contact.Supplements objFilterSupplementID2 = new Renmenex.Contact.Supplements(this.MaskLanguage, true, 2);
        this.SupplementID2DropDown.Items.Clear();
        this.SupplementID2DropDown.AppendDataBoundItems = true;
        this.SupplementID2DropDown.DataSource = objFilterSupplementID2;
        this.SupplementID2DropDown.DataTextField = "SupplementName";
        this.SupplementID2DropDown.DataValueField = "ID";
        this.SupplementID2DropDown.DataBind();

        this.SupplementID3Label.Visible = false;
        this.SupplementID3DropDown.Visible = false; 
        Renmenex.Contact.Supplements objFilterSupplementID3 = new Renmenex.Contact.Supplements(this.MaskLanguage, true, 3);
        this.SupplementID3DropDown.Items.Clear();
        this.SupplementID3DropDown.AppendDataBoundItems = true;
        this.SupplementID3DropDown.DataSource = objFilterSupplementID3;
        this.SupplementID3DropDown.DataTextField = "SupplementName";
        this.SupplementID3DropDown.DataValueField = "ID";
        this.SupplementID3DropDown.DataBind();

        this.SupplementID4Label.Visible = false;
        this.SupplementID4DropDown.Visible = false; 
        Renmenex.Contact.Supplements objFilterSupplementID4 = new Renmenex.Contact.Supplements(this.MaskLanguage, true, 4);
        this.SupplementID4DropDown.Items.Clear();
        this.SupplementID4DropDown.AppendDataBoundItems = true;
        this.SupplementID4DropDown.DataSource = objFilterSupplementID4;
        this.SupplementID4DropDown.DataTextField = "SupplementName";
        this.SupplementID4DropDown.DataValueField = "ID";
        this.SupplementID4DropDown.DataBind();

        // Statistik drop down list
        this.StatisticTypeDropDown.Items.Insert(0, CULabelling.getString("DerinewsSubscribeLabel"));
        // The three report choices are "0", "1" and "2"; "0" is preselected and leads to the
        // subscribe report.
        this.StatisticTypeDropDown.Items[0].Value = "0";
        this.StatisticTypeDropDown.Items[0].Selected = true;
        this.StatisticTypeDropDown.Items.Insert(1, CULabelling.getString("DerinewsAddressDELabel"));
        this.StatisticTypeDropDown.Items[1].Value = "1";
        this.StatisticTypeDropDown.Items.Insert(2, CULabelling.getString("DerinewsAddressFRLabel"));
        this.StatisticTypeDropDown.Items[2].Value = "2";
    }

    /// <summary>
    /// Runs on postback with the controls' posted state, picks a report code, then adds the filters
    /// in a fixed order before redirecting to showreport.aspx.
    /// </summary>
    protected void GenerateButton_Click(object sender, EventArgs e)
    {
        // Report code & page link
        string reportcode = "";
        string pageparam = "";
        // "1" and "2" pick the DE and FR address reports; "0" or any unmatched value gives the
        // subscribe report. All three add cp=0.
        switch (StatisticTypeDropDown.SelectedValue)
        {
            case "1":
                reportcode = "IND_BankIxberix_AD_All_Person_derinews_DE";
                pageparam = "&cp=0";
                break;
            case "2":
                reportcode = "IND_BankIxberix_AD_All_Person_derinews_FR";
                pageparam = "&cp=0";
                break;
            default:
                reportcode = "IND_BankIxberix_AD_All_Person_derinews_subscribe";
                pageparam = "&cp=0";
                break;
        }
        // Example of the result:
        // ?report=IND_BankIxberix_AD_All_Person_derinews_DE&cp=0&status=0&lang=99&dtype=1&to=0&from=0&plz=0&s1=...
        string navigation = "?report=" + reportcode + pageparam;
        // status
        navigation += "&status=" + this.StatusDropDown.SelectedValue;
        // lang
        navigation += "&lang=" + this.LanguageDropDown.SelectedValue;
        // dtype
        navigation += "&dtype=" + this.DateTypeDropDown.SelectedValue;
        // to date
        if (ToCheckBox.Checked && DateToTextBox.Text != "")
        {
            // The end date is added only if ToCheckBox is ticked and DateToTextBox has text;
            // otherwise to=0 is sent.
            navigation += "&to=" + DateToTextBox.Text;
        }
        else
        {
            navigation += "&to=0";
        }
        // from date
        if (FromCheckBox.Checked && DatumTextBox.Text != "")
        {
            // The start date comes from DatumTextBox under the same rule, with from=0 as the
            // fallback.
            navigation += "&from=" + DatumTextBox.Text;
        }
        else
        {
            navigation += "&from=0";
        }
        // plz
        if (PLZTextBox.Text != "")
        {
            // The postal code loses all spaces, so "12 34" is sent as plz=1234; an empty box sends
            // plz=0.
            navigation += "&plz=" + PLZTextBox.Text.Replace(" ", "");
        }
        else
        {
            navigation += "&plz=0";
        }
        // supplement_id 1-4
        navigation += "&s1=" + this.SupplementID1DropDown.SelectedValue;
        // Supplement values s1 to s4 are always added even though their lists are hidden; an empty
        // list yields an empty value, e.g. s3=.
        navigation += "&s2=" + this.SupplementID2DropDown.SelectedValue;
        navigation += "&s3=" + this.SupplementID3DropDown.SelectedValue;
        navigation += "&s4=" + this.SupplementID4DropDown.SelectedValue;
        
        // Redirect with only a URL ends this response, so nothing after it executes.
        Response.Redirect("showreport.aspx" + navigation);
    }

}
