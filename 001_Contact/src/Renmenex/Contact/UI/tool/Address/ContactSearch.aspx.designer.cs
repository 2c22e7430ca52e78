namespace Renmenex.Contact.UI.tool.Address
{
    public partial class ContactSearch
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;

        protected global::System.Web.UI.HtmlControls.HtmlForm form1;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;

        protected global::System.Web.UI.WebControls.Literal TabLiteral;

        protected global::System.Web.UI.WebControls.Label ErrorLabel;

        protected global::System.Web.UI.WebControls.Label SerialLabel;

        protected global::System.Web.UI.WebControls.TextBox SerialTextBox;

        protected global::System.Web.UI.WebControls.Label LicenceLabel;

        protected global::System.Web.UI.WebControls.TextBox LicenceTextBox;

        protected global::System.Web.UI.WebControls.Label CommentLabel;

        protected global::System.Web.UI.WebControls.TextBox CommentTextBox;

        protected global::System.Web.UI.WebControls.Button SearchButton;

        protected global::System.Web.UI.WebControls.GridView CompaniesGrid;

        protected global::System.Web.UI.WebControls.GridView PeopleGrid;
    }
}
