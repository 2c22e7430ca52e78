public partial class Activity_Overview
{
	protected System.Web.UI.HtmlControls.HtmlHead Head1;
	protected System.Web.UI.HtmlControls.HtmlForm Form1;
	protected System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
	protected System.Web.UI.HtmlControls.HtmlTableCell Tab1;
	protected System.Web.UI.HtmlControls.HtmlAnchor Tab2;
	protected System.Web.UI.HtmlControls.HtmlGenericControl TitlePartLabel;
	protected System.Web.UI.WebControls.ValidationSummary summary;
	protected System.Web.UI.HtmlControls.HtmlGenericControl StatusLabel;
	protected System.Web.UI.WebControls.ListBox StatusFieldsList;
	protected System.Web.UI.HtmlControls.HtmlGenericControl ResponsibleLabel;
	protected System.Web.UI.WebControls.ListBox UserFieldsList;
	protected System.Web.UI.WebControls.CheckBox FromCheckBox;
	protected System.Web.UI.HtmlControls.HtmlGenericControl DateFromLabel;
	protected System.Web.UI.WebControls.TextBox DatumTextBox;
	protected System.Web.UI.WebControls.CustomValidator cusvDateFrom;
	protected System.Web.UI.WebControls.CheckBox ToCheckBox;
	protected System.Web.UI.HtmlControls.HtmlGenericControl DateToLabel;
	protected System.Web.UI.WebControls.TextBox DateToTextBox;
	protected System.Web.UI.WebControls.CustomValidator cusvDateTo;
	protected System.Web.UI.WebControls.Button GenerateButton;
	protected System.Web.UI.HtmlControls.HtmlGenericControl ContainerInfoPanel;
}
