namespace Renmenex.PublicForms.UI
{
    public partial class NLPasswordForgotten
    {
        protected System.Web.UI.WebControls.ValidationSummary ValidationSummary1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl fsFormular;
        protected System.Web.UI.WebControls.Label EmailLabel;
        protected System.Web.UI.WebControls.Literal lblEmail;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvEmail;
        protected System.Web.UI.WebControls.RegularExpressionValidator revEmail;
        protected System.Web.UI.WebControls.TextBox txbEmail;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowCaptcha;
        protected System.Web.UI.WebControls.Label CaptchaLabel;
        protected System.Web.UI.WebControls.Literal lblCaptcha;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvCaptcha;
        protected System.Web.UI.WebControls.TextBox txbCaptcha;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lblText;
        protected System.Web.UI.WebControls.Button butSave;
        protected System.Web.UI.WebControls.Button butClear;
    }
}
