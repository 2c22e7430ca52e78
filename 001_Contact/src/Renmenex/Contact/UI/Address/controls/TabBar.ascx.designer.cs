namespace Renmenex.Contact.UI.Address.controls
{
    public partial class TabBar
    {
        protected global::System.Web.UI.WebControls.Table TabBarTable;
    }
}
