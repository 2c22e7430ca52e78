namespace Renmenex.MessageHandler.UI.Controls
{
    public partial class MessageOverview
    {
        protected System.Web.UI.WebControls.Label SubjectLabel;
        protected System.Web.UI.WebControls.DropDownList SubjectDropDown;
        protected System.Web.UI.WebControls.Label StatusLabel;
        protected System.Web.UI.WebControls.DropDownList StatusDropDown;
        protected System.Web.UI.WebControls.Label SenderLabel;
        protected System.Web.UI.WebControls.TextBox SenderTextBox;
        protected System.Web.UI.WebControls.Label CreatedFromLabel;
        protected System.Web.UI.WebControls.TextBox CreatedFromTextBox;
        protected System.Web.UI.WebControls.CustomValidator cusvDateFrom;
        protected System.Web.UI.WebControls.Label CreatedToLabel;
        protected System.Web.UI.WebControls.TextBox CreatedToTextBox;
        protected System.Web.UI.WebControls.CustomValidator cusvDateTo;
        protected System.Web.UI.WebControls.Button SearchButton;
        protected System.Web.UI.HtmlControls.HtmlGenericControl GridRowInfo;
        protected System.Web.UI.WebControls.GridView MessageGrid;
        protected System.Web.UI.WebControls.Panel MessagePanel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl MessageTitleLabel;
        protected System.Web.UI.WebControls.LinkButton CloseLinkButton;
        protected System.Web.UI.WebControls.LinkButton DeleteLink;
        protected System.Web.UI.HtmlControls.HtmlAnchor ContactsLink;
        protected System.Web.UI.HtmlControls.HtmlGenericControl MailCreatedLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl MailCreatedContent;
        protected System.Web.UI.HtmlControls.HtmlGenericControl MailSenderLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl MailSenderContent;
        protected System.Web.UI.HtmlControls.HtmlGenericControl MailRecipientLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl MailRecipientContent;
        protected System.Web.UI.HtmlControls.HtmlGenericControl MailSubjectLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl MailSubjectContent;
        protected System.Web.UI.WebControls.LinkButton DetailLink;
        protected System.Web.UI.WebControls.Panel DetailPanel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl ModifiedLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl ModifiedContent;
        protected System.Web.UI.HtmlControls.HtmlGenericControl IPLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl IPContent;
        protected System.Web.UI.HtmlControls.HtmlGenericControl FromURLLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl FromURLContent;
        protected System.Web.UI.HtmlControls.HtmlGenericControl ToURLLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl ToURLContent;
        protected System.Web.UI.HtmlControls.HtmlTextArea BodyArea;
        protected System.Web.UI.HtmlControls.HtmlGenericControl BodyIFrame;
        protected System.Web.UI.WebControls.Panel DeletePanel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl DeleteTitle;
        protected System.Web.UI.HtmlControls.HtmlGenericControl DeleteText;
        protected System.Web.UI.WebControls.Button DeleteButton;
        protected System.Web.UI.WebControls.Button CancelButton;
    }
}
