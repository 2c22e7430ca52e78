namespace Renmenex.Reports.UI.tool.Reports
{
    public partial class Employee_Report
    {
        protected System.Web.UI.HtmlControls.HtmlForm form1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected System.Web.UI.HtmlControls.HtmlTableCell Tab1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl TitlePartLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl ResponsibleLabel;
        protected System.Web.UI.WebControls.DropDownList ResponsibleDropDown;
        protected System.Web.UI.HtmlControls.HtmlGenericControl StatusLabel;
        protected System.Web.UI.WebControls.DropDownList StatusDropDown;
        protected System.Web.UI.HtmlControls.HtmlGenericControl DateFromLabel;
        protected System.Web.UI.WebControls.TextBox DateFromTextBox;
        protected System.Web.UI.HtmlControls.HtmlGenericControl DateToLabel;
        protected System.Web.UI.WebControls.TextBox DateToTextBox;
        protected System.Web.UI.WebControls.Button GenerateButton;
        protected System.Web.UI.HtmlControls.HtmlGenericControl ContainerInfoPanel;
    }
}
