/*
 * Builds the filter form for an activity report and turns the user's choices into a query string
 * for showreport.aspx. Page_Load resolves the UI language, falling back to 0. On the first request
 * only, it fills the labels and the status and responsible list boxes; on postbacks the controls
 * keep their state. GenerateButton_Click joins the selected list values with "|" and collapses any
 * selection that contains the "All" entry to "0". It then appends the optional date bounds and
 * redirects.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

public partial class Activity_Overview : System.Web.UI.Page
{

	/// <summary>
	/// Label source for the UI language. It is rebuilt in Page_Load on every request, because page
	/// fields do not survive between requests.
	/// </summary>
	protected Renmenex.Labelling.Labelling CULabelling;
	protected int MaskLanguage;
	protected void Page_Load(object sender, EventArgs e)
	{
		MaskLanguage = 0; //default
		try
		{
			// If reading the identity's language throws, the empty catch leaves MaskLanguage at 0
			// so the page still renders.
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
		Tab1.InnerText = CULabelling.getString("ActivityLabel");
		Tab2.InnerText = CULabelling.getString("OfferLabel");
		// Tab1 gets no href because it stands for this page; Tab2 links to the offer overview.
		Tab2.Attributes.Add("href", "offert_overview.aspx");

		//title part
		TitlePartLabel.InnerText = CULabelling.getString("ActivityLabel");

		//Name
		this.StatusLabel.InnerText = CULabelling.getString("StatusLabel");
		this.ResponsibleLabel.InnerText = CULabelling.getString("ResponsibleLabel");
		this.DateFromLabel.InnerText = CULabelling.getString("DateFromLabel");
		this.DateToLabel.InnerText = CULabelling.getString("DateToLabel");
		this.GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");

		// Both date validators share one localized message; GenerateButton_Click checks
		// Page.IsValid before using the dates.
		this.cusvDateFrom.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
		this.cusvDateTo.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");

	}

	/// <summary>
	/// Init Drop downs
	/// </summary>
	private void InitList()
	{
		Renmenex.Contact.ActivityStatus ActivityStatus = new Renmenex.Contact.ActivityStatus(this.MaskLanguage);
		StatusFieldsList.Items.Clear();
		// AppendDataBoundItems keeps existing items across DataBind, so the Clear before it is
		// what stops a repeat call from duplicating entries.
		StatusFieldsList.AppendDataBoundItems = true;
		StatusFieldsList.DataSource = ActivityStatus;
		StatusFieldsList.DataTextField = "ActivityStatusName";
		StatusFieldsList.DataValueField = "ID";
		StatusFieldsList.DataBind();
		// The "All" entry goes to index 0 with value "0", which GenerateButton_Click treats as no
		// status filter. With SelectedIndex -1 nothing is preselected, so an untouched list also
		// yields "0".
		StatusFieldsList.Items.Insert(0, CULabelling.getString("AllLabel"));
		StatusFieldsList.Items[0].Value = "0";
        StatusFieldsList.SelectedIndex = -1;

		Renmenex.Contact.Responsibles resp = new Renmenex.Contact.Responsibles(
			true,
			int.Parse(Renmenex.ContentUpdate.Utility.GetSettingValue("CompanyID"))
		);
		UserFieldsList.Items.Clear();
		UserFieldsList.AppendDataBoundItems = true;
		UserFieldsList.DataSource = resp;
		UserFieldsList.DataTextField = "UserName";
		UserFieldsList.DataValueField = "ID";
		UserFieldsList.DataBind();
		UserFieldsList.Items.Insert(0, CULabelling.getString("AllLabel"));
		UserFieldsList.Items[0].Value = "0";
        string ContactId;
        try
		{
			// If the identity lookup throws, "-1" is passed on, and LoadListIndex leaves the list
			// unselected unless an item carries that value.
			ContactId = Renmenex.ContentUpdate.Identity.ContactId.ToString();
		}
		catch
		{
			ContactId = "-1";
		}
		this.LoadListIndex(UserFieldsList, ContactId);
	}

	/// <summary>
	/// Clears the selection and then selects the item whose value equals selectedValue; null, empty
	/// and "0" leave the list untouched. When no item matches, FindByValue returns null, the
	/// dereference throws, and the catch clears the selection again.
	/// </summary>
	private void LoadListIndex(ListBox listBox, string selectedValue)
	{
		if ((selectedValue != "" && selectedValue != null) && selectedValue != "0")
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
		// Stops on failed validation so no report URL is built from rejected dates.
		if (!Page.IsValid)
		{
			return;
		}
		//prepare the query string
		string responsible = "0";
		bool SwitchResponsible = false;
		for (int controlIndex = 0; controlIndex < UserFieldsList.Items.Count; controlIndex++)
		{
			// Compares the bool's string form, so this is simply a test of Selected.
			if (Convert.ToString(UserFieldsList.Items[controlIndex].Selected) == "True")
			{
				if (!SwitchResponsible)
				{
					responsible = UserFieldsList.Items[controlIndex].Value;
					SwitchResponsible = true;
				}
				else
				{
					responsible += "|" + UserFieldsList.Items[controlIndex].Value;
				}
				// "All" sits at index 0 and is reached first, so any selection that includes it
				// gives "0". For example, All, 5 and 7 give "0", while 5 and 7 alone give "5|7";
				// no selection at all leaves "0".
				if (UserFieldsList.Items[controlIndex].Value == "0")
				{
					responsible = "0";
					break;
				}
			}
		}

		// Same joining and "All" rule as for responsible, applied to the status list.
		string companystatus = "0";
		bool SwitchStatus = false;
		for (int controlIndex = 0; controlIndex < StatusFieldsList.Items.Count; controlIndex++)
		{
			if (Convert.ToString(StatusFieldsList.Items[controlIndex].Selected) == "True")
			{
				if (!SwitchStatus)
				{
					companystatus = StatusFieldsList.Items[controlIndex].Value;
					SwitchStatus = true;
				}
				else
				{
					companystatus += "|" + StatusFieldsList.Items[controlIndex].Value;
				}
				if (StatusFieldsList.Items[controlIndex].Value == "0")
				{
					companystatus = "0";
					break;
				}
			}
		}

		//Build querystring
		string param = "?report=cr_activitylist";
		param += "&status=" + companystatus;
		param += "&responsible=" + responsible;
		param += "&company=" + "0";
		param += "&lang=" + "0";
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
