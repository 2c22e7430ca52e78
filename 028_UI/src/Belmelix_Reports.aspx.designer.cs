public partial class Belmelix_Reports
{
    protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
    protected global::System.Web.UI.HtmlControls.HtmlForm Form1;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
    protected global::System.Web.UI.HtmlControls.HtmlTableCell Tab1;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitlePartLabel;
    protected global::System.Web.UI.WebControls.ValidationSummary summary;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl StatisticLabel;
    protected global::System.Web.UI.WebControls.DropDownList StatisticTypeDropDown;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl ProfessurList;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl ProfessurLabel;
    protected global::System.Web.UI.WebControls.DropDownList ProfessurDropDown;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl FakultätList;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl FakultätLabel;
    protected global::System.Web.UI.WebControls.DropDownList FakultätDropDown;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl JahrgangList;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl JahrgangLabel;
    protected global::System.Web.UI.WebControls.DropDownList JahrgangDropDown;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl JahrvonList;
    protected global::System.Web.UI.WebControls.CheckBox FromCheckBox;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl DateFromLabel;
    protected global::System.Web.UI.WebControls.TextBox DatumTextBox;
    protected global::System.Web.UI.WebControls.RangeValidator YearFromValidator;
    protected global::System.Web.UI.WebControls.CompareValidator DateCompareValidator;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl JahrbisList;
    protected global::System.Web.UI.WebControls.CheckBox ToCheckBox;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl DateToLabel;
    protected global::System.Web.UI.WebControls.TextBox DateToTextBox;
    protected global::System.Web.UI.WebControls.RangeValidator YearToValidator;
    protected global::System.Web.UI.WebControls.Button GenerateButton;
    protected global::System.Web.UI.HtmlControls.HtmlGenericControl ContainerInfoPanel;
}
