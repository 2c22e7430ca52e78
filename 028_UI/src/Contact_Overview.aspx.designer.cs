public partial class Contact_Overview
{
	protected System.Web.UI.HtmlControls.HtmlForm form1;
	protected System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
	protected System.Web.UI.HtmlControls.HtmlTableCell Tab1;
	protected System.Web.UI.HtmlControls.HtmlAnchor Tab2;
	protected System.Web.UI.HtmlControls.HtmlAnchor Tab3;
	protected System.Web.UI.HtmlControls.HtmlAnchor Tab4;
	protected System.Web.UI.HtmlControls.HtmlTableCell TdTab5;
	protected System.Web.UI.HtmlControls.HtmlAnchor Tab5;
	protected System.Web.UI.HtmlControls.HtmlGenericControl TitlePartLabel;
	protected System.Web.UI.HtmlControls.HtmlGenericControl StatisticTypeLabel;
	protected System.Web.UI.WebControls.DropDownList StatisticTypeDropDown;
	protected System.Web.UI.WebControls.Button GenerateButton;
	protected System.Web.UI.HtmlControls.HtmlGenericControl ContainerInfoPanel;
}
