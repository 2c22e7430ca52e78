/*
 * Lets the user pick one of three contact statistics and redirects to showreport.aspx with the
 * matching report name and lang=0. Page_Load resolves the UI language, using 0 if the identity
 * lookup throws, and reads obj_id from the query string. Labels and the statistic list are built
 * only on the first request. There are no date or filter controls, so the query string carries
 * only report and lang.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

public partial class Contact_Overview : System.Web.UI.Page
{

	protected Renmenex.Labelling.Labelling CULabelling;
	protected int MaskLanguage;
	protected string ObjID;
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
		ObjID = "0";
		try
		{
			// The QueryString indexer returns null rather than throwing when obj_id is absent, so
			// in that case ObjID ends as null, not "0".
			ObjID = Request.QueryString["obj_id"];
		}
		catch
		{ }

		//check if first call
		if (!this.Page.IsPostBack)
		{
			//for the system labels
			this.Labelling();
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
		ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");
		TitleLabel.InnerText = CULabelling.getString("StatisticsLabel");

		//tabs
		Tab1.InnerText = CULabelling.getString("ContactLabel");
		// Tab1 marks this page and has no href; the other tabs link to sibling report pages.
		Tab2.InnerText = CULabelling.getString("AddressDataLabel");
		Tab2.Attributes.Add("href", "contact_address.aspx");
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
		TitlePartLabel.InnerText = CULabelling.getString("ContactLabel");


		StatisticTypeLabel.InnerText = CULabelling.getString("StatisticsLabel");
		this.GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");
	}

	/// <summary>
	/// Init Drop downs
	/// </summary>
	private void InitList()
	{
		StatisticTypeDropDown.Items.Insert(0, CULabelling.getString("ContactOverviewLabel"));
		StatisticTypeDropDown.Items[0].Value = "0";
		StatisticTypeDropDown.Items[0].Selected = true;
		StatisticTypeDropDown.Items.Insert(1, CULabelling.getString("CategoryOverviewLabel"));
		StatisticTypeDropDown.Items[1].Value = "1";
		// The third entry joins the category label with the detail label in parentheses, with no
		// space before the opening bracket.
		StatisticTypeDropDown.Items.Insert(2, CULabelling.getString("CategoryOverviewLabel") + "(" + CULabelling.getString("DetailLabel") + ")");
		StatisticTypeDropDown.Items[2].Value = "2";


	}

	protected void GenerateButton_Click(object sender, EventArgs e)
	{
		string report = "";
		// "1" and "2" pick the category reports. "0", the preselected entry, and any other value
		// fall to the default ad_contact_overview.
		switch (StatisticTypeDropDown.SelectedValue)
		{
			case "1":
				report = "ad_category_overview";
				break;
			case "2":
				report = "ad_category_overview_detail";
				break;
			default:
				report = "ad_contact_overview";
				break;
		}

		//Build querystring
		string param = "?report=" + report;
		// The language is always sent as 0, whatever MaskLanguage holds.
		param += "&lang=" + "0";

		Response.Redirect("showreport.aspx" + param);
	}
}
