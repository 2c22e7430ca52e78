namespace Renmenex.MessageHandler.UI
{
    public partial class MessagesOver
    {
        protected System.Web.UI.HtmlControls.HtmlForm form1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected System.Web.UI.HtmlControls.HtmlTableCell Tab1;
        protected Renmenex.MessageHandler.UI.Controls.MessageOverview MessageOverview1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl ContainerInfoPanel;
    }
}
