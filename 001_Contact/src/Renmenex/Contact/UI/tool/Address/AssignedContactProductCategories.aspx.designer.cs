namespace Renmenex.Contact.UI.tool.Address
{
    public partial class AssignedContactProductCategories
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;

        protected global::System.Web.UI.HtmlControls.HtmlForm form1;

        protected global::System.Web.UI.WebControls.Repeater RemovableCatRepeater;
    }
}
