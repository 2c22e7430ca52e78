namespace Renmenex.PublicForms.UI
{
    public partial class NLForward
    {
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TextLabel;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl MessageInfo;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl MessageLabel;
        protected global::System.Web.UI.WebControls.ValidationSummary ValidationSummary1;
        protected global::System.Web.UI.WebControls.Label Recipient1Label;
        protected global::System.Web.UI.WebControls.Literal RecipientLabel;
        protected global::System.Web.UI.WebControls.RequiredFieldValidator RecipientValidator;
        protected global::System.Web.UI.WebControls.RegularExpressionValidator revEmail;
        protected global::System.Web.UI.WebControls.TextBox RecipientTextBox;
        protected global::System.Web.UI.WebControls.Label Subject1Label;
        protected global::System.Web.UI.WebControls.Literal SubjectLabel;
        protected global::System.Web.UI.WebControls.RequiredFieldValidator SubjectValidator;
        protected global::System.Web.UI.WebControls.TextBox SubjectTextBox;
        protected global::System.Web.UI.WebControls.Label Comment1Label;
        protected global::System.Web.UI.WebControls.Literal CommentLabel;
        protected global::System.Web.UI.WebControls.TextBox CommentTextBox;
        protected global::System.Web.UI.WebControls.Button butSend;
    }
}
