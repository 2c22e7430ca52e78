public partial class Contact_New_Subscription
{
	protected System.Web.UI.HtmlControls.HtmlHead Head1;
	protected System.Web.UI.HtmlControls.HtmlForm DeliveryOverviewForm;
	protected System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
	protected System.Web.UI.HtmlControls.HtmlAnchor Tab1;
	protected System.Web.UI.HtmlControls.HtmlAnchor Tab2;
	protected System.Web.UI.HtmlControls.HtmlAnchor Tab3;
	protected System.Web.UI.HtmlControls.HtmlAnchor Tab4;
	protected System.Web.UI.HtmlControls.HtmlTableCell TdTab5;
	protected System.Web.UI.HtmlControls.HtmlAnchor Tab5;
	protected System.Web.UI.HtmlControls.HtmlGenericControl TitlePartLabel;
	protected System.Web.UI.WebControls.ValidationSummary summary;
	protected System.Web.UI.HtmlControls.HtmlGenericControl StatisticTypeLabel;
	protected System.Web.UI.WebControls.DropDownList StatisticTypeDropDown;
	protected System.Web.UI.WebControls.CheckBox FromCheckBox;
	protected System.Web.UI.HtmlControls.HtmlGenericControl DateFromLabel;
	protected System.Web.UI.WebControls.TextBox DatumTextBox;
	protected System.Web.UI.WebControls.CustomValidator cusvDateFrom;
	protected System.Web.UI.WebControls.CheckBox ToCheckBox;
	protected System.Web.UI.HtmlControls.HtmlGenericControl DateToLabel;
	protected System.Web.UI.WebControls.TextBox DateToTextBox;
	protected System.Web.UI.WebControls.CustomValidator cusDateTo;
	protected System.Web.UI.WebControls.Button GenerateButton;
	protected System.Web.UI.HtmlControls.HtmlGenericControl ContainerInfoPanel;
}
