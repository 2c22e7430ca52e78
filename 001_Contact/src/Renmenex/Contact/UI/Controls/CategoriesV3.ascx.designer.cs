namespace Renmenex.Contact.UI.Controls
{
    public partial class CategoriesV3
    {
        protected global::System.Web.UI.WebControls.Repeater simpleRepeater;

        protected global::System.Web.UI.WebControls.Button btnCheckData;

        protected global::System.Web.UI.WebControls.Button btnShowDataFromBackingSource;
    }
}
