/*
 * Builds the filter form for contact address reports and redirects to showreport.aspx with the
 * chosen options as a query string. Page_Load resolves the UI language, using 0 if the identity
 * lookup throws. On the first request only, it sets the labels, calls the empty InitCalendar and
 * fills the drop-downs; postbacks keep control state. Labels come from two sources: CULabelling
 * for system texts and DBLabelling for address field names. GenerateButton_Click maps the
 * statistic type to a report name and a cp flag. It then appends status, language, date type,
 * optional dates, postal code and four supplement values.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

public partial class Contact_Address : System.Web.UI.Page
{

	protected Renmenex.Labelling.Labelling CULabelling;
	/// <summary>
	/// Assigned only inside Labelling, which runs on the first request, so it is null during
	/// postbacks.
	/// </summary>
	protected Renmenex.Contact.Labelling DBLabelling;
	protected int MaskLanguage;
	protected void Page_Load(object sender, EventArgs e)
	{
		MaskLanguage = 0; //default
		try
		{
			MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
		}
		catch
		{ }
		CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
		//check if first call
		if (!IsPostBack)
		{
			//for the system labels
			this.Labelling();
			this.InitCalendar();
			this.InitList();
		}
	}

	/// <summary>
	/// system labels
	/// </summary>
	private void Labelling()
	{
		//area title
		this.Page.Title = CULabelling.getString("RenmenexReportLabel");
        this.ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");
		TitleLabel.InnerText = CULabelling.getString("StatisticsLabel");

		//tabs
		Tab1.InnerText = CULabelling.getString("ContactLabel");
		// Tab2 has no href since it is this page; the other tabs link to sibling report pages.
		Tab1.Attributes.Add("href", "contact_overview.aspx");
		Tab2.InnerText = CULabelling.getString("AddressDataLabel");
		Tab3.InnerText = CULabelling.getString("CategoryAddressLabel");
		Tab3.Attributes.Add("href", "contact_categories_address.aspx");
		Tab4.InnerText = CULabelling.getString("UnSubscriberLabel");
		Tab4.Attributes.Add("href", "contact_categories_un_subscribe.aspx");
		//Check-Existenz
		if (Renmenex.Reports.UI.UtilityReport.IsActivePublicShortContactUrlStatistic())
		{
			TdTab5.Visible = true;
			Tab5.InnerText = CULabelling.getString("AddressDataWithProfileLabel");
			Tab5.Attributes.Add("href", "Contact_New_Subscription.aspx");
		}
		else
		{
			TdTab5.Visible = false;
		}

		//title part
		TitlePartLabel.InnerText = CULabelling.getString("AddressDataLabel");

		this.StatusLabel.InnerText = CULabelling.getString("StatusLabel");
		this.LanguageLabel.InnerText = CULabelling.getString("LanguageLabel");
		this.DateLabel.InnerText = CULabelling.getString("DateLabel");
		this.DateFromLabel.InnerText = CULabelling.getString("DateFromLabel");
		this.DateToLabel.InnerText = CULabelling.getString("DateToLabel");
		StatisticTypeLabel.InnerText = CULabelling.getString("StatisticsLabel");
		this.GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");

		// Field labels come from the contact module's labelling, which takes the language id as a
		// string.
		DBLabelling = new Renmenex.Contact.Labelling(MaskLanguage.ToString());
		this.PLZLabel.InnerText = DBLabelling.GetString("PostalCode");
		this.SupplementID1Label.InnerText = DBLabelling.GetString("adrSupplementID1");
		this.SupplementID2Label.InnerText = DBLabelling.GetString("adrSupplementID2");
		this.SupplementID3Label.InnerText = DBLabelling.GetString("adrSupplementID3");
		this.SupplementID4Label.InnerText = DBLabelling.GetString("adrSupplementID4");


		this.cusvDateFrom.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
		this.cusDateTo.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
	}

	/// <summary>
	/// Has no body; calling it has no effect.
	/// </summary>
	private void InitCalendar()
	{
	}

	/// <summary>
	/// Init Drop downs
	/// </summary>
	private void InitList()
	{
		Renmenex.Contact.ContactStates ContactStates = new Renmenex.Contact.ContactStates(this.MaskLanguage);
		StatusDropDown.Items.Clear();
		StatusDropDown.AppendDataBoundItems = true;
		StatusDropDown.DataSource = ContactStates;
		StatusDropDown.DataTextField = "ContactStatusName";
		StatusDropDown.DataValueField = "ID";
		StatusDropDown.DataBind();
		StatusDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
		StatusDropDown.Items[0].Value = "0";
		// Value "0" is preselected, so the report gets status=0 unless the user picks a state.
		StatusDropDown.Items[0].Selected = true;

		// Sent as dtype: "1" is shown with the create-date label and preselected, and "2" is shown
		// with the modified-date label.
		DateTypeDropDown.Items.Insert(0, CULabelling.getString("CreateDateLabel"));
		DateTypeDropDown.Items[0].Value = "1";
		DateTypeDropDown.Items[0].Selected = true;
		DateTypeDropDown.Items.Insert(1, CULabelling.getString("ModifiedDateLabel"));
		DateTypeDropDown.Items[1].Value = "2";


		Renmenex.ContentUpdate.Languages languages = new Renmenex.ContentUpdate.Languages();
		languages.Load(0);
		LanguageDropDown.Items.Clear();
		LanguageDropDown.AppendDataBoundItems = true;
		LanguageDropDown.DataSource = languages;
		LanguageDropDown.DataTextField = "Name";
		LanguageDropDown.DataValueField = "ID";
		// The "All" entry is inserted before DataBind, and because AppendDataBoundItems is set it
		// stays at index 0 with the languages after it. Its value is "99", not "0", so lang=99 is
		// sent when no language is chosen.
		LanguageDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
		LanguageDropDown.Items[0].Value = "99";
		LanguageDropDown.Items[0].Selected = true;

		LanguageDropDown.DataBind();

		// Each supplement list is bound to its own Supplements set, numbered 1 to 4. No "All"
		// entry is added here, so the first bound item is the default sent as s1 to s4.
		Renmenex.Contact.Supplements Supplement1 = new Renmenex.Contact.Supplements(MaskLanguage, true, 1);
		SupplementID1DropDown.Items.Clear();
		SupplementID1DropDown.AppendDataBoundItems = true;
		SupplementID1DropDown.DataSource = Supplement1;
		SupplementID1DropDown.DataTextField = "SupplementName";
		SupplementID1DropDown.DataValueField = "ID";
		SupplementID1DropDown.DataBind();

		Renmenex.Contact.Supplements Supplement2 = new Renmenex.Contact.Supplements(MaskLanguage, true, 2);
		SupplementID2DropDown.Items.Clear();
		SupplementID2DropDown.AppendDataBoundItems = true;
		SupplementID2DropDown.DataSource = Supplement2;
		SupplementID2DropDown.DataTextField = "SupplementName";
		SupplementID2DropDown.DataValueField = "ID";
		SupplementID2DropDown.DataBind();

		Renmenex.Contact.Supplements Supplement3 = new Renmenex.Contact.Supplements(MaskLanguage, true, 3);
		SupplementID3DropDown.Items.Clear();
		SupplementID3DropDown.AppendDataBoundItems = true;
		SupplementID3DropDown.DataSource = Supplement3;
		SupplementID3DropDown.DataTextField = "SupplementName";
		SupplementID3DropDown.DataValueField = "ID";
		SupplementID3DropDown.DataBind();

		Renmenex.Contact.Supplements Supplement4 = new Renmenex.Contact.Supplements(MaskLanguage, true, 4);
		SupplementID4DropDown.Items.Clear();
		SupplementID4DropDown.AppendDataBoundItems = true;
		SupplementID4DropDown.DataSource = Supplement4;
		SupplementID4DropDown.DataTextField = "SupplementName";
		SupplementID4DropDown.DataValueField = "ID";
		SupplementID4DropDown.DataBind();

		// Values 0 to 7 match the cases in GenerateButton_Click; "0" is preselected and reaches
		// the default branch there.
		StatisticTypeDropDown.Items.Insert(0, CULabelling.getString("CompanyMailingLabel"));
		StatisticTypeDropDown.Items[0].Value = "0";
		StatisticTypeDropDown.Items[0].Selected = true;
		StatisticTypeDropDown.Items.Insert(1, CULabelling.getString("CompanyContactMailingLabel"));
		StatisticTypeDropDown.Items[1].Value = "1";
		StatisticTypeDropDown.Items.Insert(2, CULabelling.getString("ContactMailingLabel"));
		StatisticTypeDropDown.Items[2].Value = "2";
		StatisticTypeDropDown.Items.Insert(3, CULabelling.getString("CompanyPhoneLabel"));
		StatisticTypeDropDown.Items[3].Value = "3";
		StatisticTypeDropDown.Items.Insert(4, CULabelling.getString("CompanyContactPhoneLabel"));
		StatisticTypeDropDown.Items[4].Value = "4";
		StatisticTypeDropDown.Items.Insert(5, CULabelling.getString("ContactPhoneLabel"));
		StatisticTypeDropDown.Items[5].Value = "5";
		StatisticTypeDropDown.Items.Insert(6, CULabelling.getString("AllCompanyAddress"));
		StatisticTypeDropDown.Items[6].Value = "6";
		StatisticTypeDropDown.Items.Insert(7, CULabelling.getString("AllPersonAddress"));
		StatisticTypeDropDown.Items[7].Value = "7";
	}

	protected void GenerateButton_Click(object sender, EventArgs e)
	{
		string report = "";
		string param_cp = "";
		// For example, "4" gives report=ad_phone_company&cp=1, and "3" gives the same report with
		// cp=0. "0" and any unlisted value use ad_mailing_company with cp=0, while "1" uses that
		// report with cp=1.
		switch (StatisticTypeDropDown.SelectedValue)
		{
			case "1":
				report = "ad_mailing_company";
				param_cp = "&cp=" + "1";
				break;
			case "2":
				report = "ad_mailing_person";
				param_cp = "&cp=" + "0";
				break;
			case "3":
				report = "ad_phone_company";
				param_cp = "&cp=" + "0";
				break;
			case "4":
				report = "ad_phone_company";
				param_cp = "&cp=" + "1";
				break;
			case "5":
				report = "ad_phone_person";
				param_cp = "&cp=" + "0";
				break;
			case "6":
				report = "ad_all_company";
				param_cp = "&cp=" + "0";
				break;
			case "7":
				report = "ad_all_person";
				param_cp = "&cp=" + "0";
				break;
			default:
				report = "ad_mailing_company";
				param_cp = "&cp=" + "0";
				break;
		}

		//Build querystring
		string param = "?report=" + report + param_cp;
		// SelectedValue returns the preselected entry's value when the user changed nothing: "0"
		// for status, "99" for language, "1" for date type.
		param += "&status=" + StatusDropDown.SelectedValue;
		param += "&lang=" + LanguageDropDown.SelectedValue;
		param += "&dtype=" + DateTypeDropDown.SelectedValue;

		//Datum bis
		if (ToCheckBox.Checked == true && DateToTextBox.Text != "")
		{
			param += "&to=" + DateToTextBox.Text;
		}
		else
		{
			param += "&to=" + "0";
		}
		//Datum von
		if (FromCheckBox.Checked == true && DatumTextBox.Text != "")
		{
			param += "&from=" + DatumTextBox.Text;
		}
		else
		{
			param += "&from=" + "0";
		}
		//PLZ
		if (PLZTextBox.Text != "")
		{
			// Spaces are stripped, so "12 345" is sent as "12345"; an empty box sends "0".
			param += "&plz=" + PLZTextBox.Text.Replace(" ", "");
		}
		else
		{
			param += "&plz=" + "0";
		}
		//Details1
		param += "&s1=" + SupplementID1DropDown.SelectedValue;
		//Details2
		param += "&s2=" + SupplementID2DropDown.SelectedValue;
		//Details3
		param += "&s3=" + SupplementID3DropDown.SelectedValue;
		//Details4
		param += "&s4=" + SupplementID4DropDown.SelectedValue;

		// The one-argument Response.Redirect ends the current request after setting the redirect.
		Response.Redirect("showreport.aspx" + param);
	}
}
