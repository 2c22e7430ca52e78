namespace Renmenex.Reporting.UI
{
	public partial class SuggestionBox
	{
		protected global::System.Web.UI.WebControls.HiddenField HiddenIdentity;
		protected global::System.Web.UI.WebControls.Label AutocompleteLabel;
		protected global::System.Web.UI.WebControls.TextBox AutocompleteTextBox;
		protected global::AjaxControlToolkit.AutoCompleteExtender AutocompleteTextBoxExtender;
	}
}
