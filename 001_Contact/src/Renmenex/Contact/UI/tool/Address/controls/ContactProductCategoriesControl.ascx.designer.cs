namespace Renmenex.Contact.UI.tool.Address.controls
{
    public partial class ContactProductCategoriesControl
    {
        protected System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;

        protected System.Web.UI.HtmlControls.HtmlGenericControl AddKatTitle;

        protected System.Web.UI.WebControls.Repeater AddableCatRepeater;

        protected System.Web.UI.HtmlControls.HtmlGenericControl RemoveKatTitle;

        protected System.Web.UI.WebControls.Literal FrameSrc;

        protected System.Web.UI.WebControls.Literal contactidliteral;

        protected System.Web.UI.WebControls.Literal languageliteral;
    }
}
