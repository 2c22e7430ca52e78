/*
 * Builds the filter form for the new-subscriber-with-profile report and redirects to
 * showreport.aspx with a query string. Page_Load resolves the UI language, using 0 if the identity
 * lookup throws. On the first request it sets labels, calls the empty InitCalendar and adds the
 * single statistic type. GenerateButton_Click turns that type into a report name with cp=0 and
 * appends optional from and to dates.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

public partial class Contact_New_Subscription : System.Web.UI.Page
{

	protected Renmenex.Labelling.Labelling CULabelling;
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
		Tab1.Attributes.Add("href", "contact_overview.aspx");
		Tab2.InnerText = CULabelling.getString("AddressDataLabel");
		Tab2.Attributes.Add("href", "contact_address.aspx");
		Tab3.InnerText = CULabelling.getString("CategoryAddressLabel");
		Tab3.Attributes.Add("href", "contact_categories_address.aspx");
		Tab4.InnerText = CULabelling.getString("UnSubscriberLabel");
		Tab4.Attributes.Add("href", "contact_categories_un_subscribe.aspx");

		//Check-Existenz
		if (Renmenex.Reports.UI.UtilityReport.IsActivePublicShortContactUrlStatistic())
		{
			// Tab5 stands for this page, so it gets text but no href; its cell is shown only when
			// UtilityReport reports the statistic as active.
			TdTab5.Visible = true;
			Tab5.InnerText = CULabelling.getString("AddressDataWithProfileLabel");
		}
		else
		{
			TdTab5.Visible = false;
		}

		//title part
		TitlePartLabel.InnerText = CULabelling.getString("AddressDataLabel");

		this.DateFromLabel.InnerText = CULabelling.getString("DateFromLabel");
		this.DateToLabel.InnerText = CULabelling.getString("DateToLabel");
		StatisticTypeLabel.InnerText = CULabelling.getString("StatisticsLabel");
		this.GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");

		DBLabelling = new Renmenex.Contact.Labelling(MaskLanguage.ToString());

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
		// The only entry has value "1", which is the one case handled in GenerateButton_Click.
		StatisticTypeDropDown.Items.Insert(0, CULabelling.getString("NewSubscriptionProfileLabel"));
		StatisticTypeDropDown.Items[0].Value = "1";
		StatisticTypeDropDown.Items[0].Selected = true;
	}

	protected void GenerateButton_Click(object sender, EventArgs e)
	{
		string report = "";
		string param_cp = "";
		// Value "1" maps to report=ad_newsubscriber_withprofile with cp=0.
		switch (StatisticTypeDropDown.SelectedValue)
		{
			case "1":
				report = "ad_newsubscriber_withprofile";
				param_cp = "&cp=" + "0";
				break;
		}

		//Build querystring
		string param = "?report=" + report + param_cp;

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
		
		// The one-argument Response.Redirect ends the current request after setting the redirect.
		Response.Redirect("showreport.aspx" + param);
	}
}
