namespace Renmenex.Reporting.UI.tool.Reporting.controls {
    public partial class AccountForm {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl Title;
        protected SuggestionBox KundeSuggestionBox;
        protected global::System.Web.UI.WebControls.ImageButton SearchButton;
        protected SuggestionBox ProjectSuggestionBox;
        protected global::System.Web.UI.WebControls.ImageButton ProjectSearchButton;
        protected global::System.Web.UI.WebControls.Label DauerbisLabel;
        protected global::System.Web.UI.WebControls.TextBox DauerbisBox;
        protected global::System.Web.UI.WebControls.ImageButton DauerbisButton;
        protected global::AjaxControlToolkit.CalendarExtender ModalCalendarExtender;
        protected global::System.Web.UI.WebControls.Label StatusLabel;
        protected global::System.Web.UI.WebControls.DropDownList StatusDDL;
        protected global::System.Web.UI.WebControls.LinkButton VerbuchenButton;
        protected global::System.Web.UI.WebControls.Literal ErrorLiteral;
        protected global::System.Web.UI.WebControls.Literal Error2Literal;
    }
}
