namespace Renmenex.Reports.UI.tool.Reports
{
    public partial class Newsletter_Address
    {
        protected System.Web.UI.HtmlControls.HtmlHead Head1;
        protected System.Web.UI.HtmlControls.HtmlForm Form1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected System.Web.UI.HtmlControls.HtmlAnchor Tab1;
        protected System.Web.UI.HtmlControls.HtmlAnchor Tab2;
        protected System.Web.UI.HtmlControls.HtmlTableCell Tab3;
        protected System.Web.UI.HtmlControls.HtmlGenericControl TitlePartLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl StatisticLabel;
        protected System.Web.UI.WebControls.DropDownList StatisticTypeDropDown;
        protected System.Web.UI.HtmlControls.HtmlGenericControl TypeLabel;
        protected System.Web.UI.WebControls.DropDownList TypeDropDown;
        protected System.Web.UI.HtmlControls.HtmlGenericControl LanguageLabel;
        protected System.Web.UI.WebControls.DropDownList LanguageDropDown;
        protected System.Web.UI.WebControls.Button GenerateButton;
        protected System.Web.UI.HtmlControls.HtmlGenericControl PathLabel;
        protected System.Web.UI.WebControls.DropDownList NLKatDropDownList;
        protected System.Web.UI.WebControls.GridView CompareGrid;
        protected System.Web.UI.HtmlControls.HtmlGenericControl ContainerInfoPanel;
    }
}
