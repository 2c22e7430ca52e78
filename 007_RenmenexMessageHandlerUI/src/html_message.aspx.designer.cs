namespace Renmenex.MessageHandler.UI
{
    public partial class html_message
    {
        protected System.Web.UI.WebControls.Literal BodyLiteral;
    }
}
