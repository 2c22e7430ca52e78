namespace Renmenex.Contact.UI.Address
{
    public partial class FormManagement
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected global::Renmenex.Contact.UI.Address.controls.TabBar TabBar1;
        protected global::System.Web.UI.WebControls.Button btnAddNew;
        protected global::System.Web.UI.WebControls.GridView grdForm;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl FormManagementEditTitle;
        protected global::System.Web.UI.WebControls.HiddenField hfFormId;
        protected global::System.Web.UI.WebControls.Label lblFormName;
        protected global::System.Web.UI.WebControls.TextBox txtFormName;
        protected global::System.Web.UI.WebControls.Label lblDataForm;
        protected global::System.Web.UI.WebControls.TextBox txtDataForm;
        protected global::System.Web.UI.WebControls.Label lblPasswordLengthInt;
        protected global::System.Web.UI.WebControls.TextBox txtPasswordLengthInt;
        protected global::System.Web.UI.WebControls.Label lblPasswordLengthMax;
        protected global::System.Web.UI.WebControls.TextBox txtPasswordLengthMax;
        protected global::System.Web.UI.WebControls.Label lblPasswordHisCheck;
        protected global::System.Web.UI.WebControls.TextBox txtPasswordHisCheck;
        protected global::System.Web.UI.WebControls.Label lblPasswordExprire;
        protected global::System.Web.UI.WebControls.TextBox txtPasswordExprire;
        protected global::System.Web.UI.WebControls.Label lblPasswordIncludeCharacter;
        protected global::System.Web.UI.WebControls.CheckBox chkPasswordIncludeCharacter;
        protected global::System.Web.UI.WebControls.Label lblPasswordIncludeNumber;
        protected global::System.Web.UI.WebControls.CheckBox chkPasswordIncludeNumber;
        protected global::System.Web.UI.WebControls.Label lblPasswordIncludeSpecCharacter;
        protected global::System.Web.UI.WebControls.CheckBox chkPasswordIncludeSpecCharacter;
        protected global::System.Web.UI.WebControls.Label lblPassIncludeUpLow;
        protected global::System.Web.UI.WebControls.CheckBox chkPassIncludeUpLow;
        protected global::System.Web.UI.WebControls.Label lblPasswordFailedTry;
        protected global::System.Web.UI.WebControls.TextBox txtPasswordFailedTry;
        protected global::System.Web.UI.WebControls.Label lblPassExpireNotify;
        protected global::System.Web.UI.WebControls.TextBox txtPassExpireNotify;
        protected global::System.Web.UI.WebControls.Label lblMesgError;
        protected global::System.Web.UI.HtmlControls.HtmlTextArea txtMesgError;
        protected global::System.Web.UI.WebControls.Label lblMesgAccountLock;
        protected global::System.Web.UI.HtmlControls.HtmlTextArea txtMesgAccountLock;
        protected global::System.Web.UI.WebControls.Label lblMesgPasswordExpire;
        protected global::System.Web.UI.HtmlControls.HtmlTextArea txtMesgPasswordExpire;
        protected global::System.Web.UI.WebControls.Button btnSave;
        protected global::System.Web.UI.WebControls.Button btnCancel;
        protected global::System.Web.UI.WebControls.Button btnDelete;
        protected global::System.Web.UI.WebControls.Panel Question;
        protected global::System.Web.UI.WebControls.HiddenField hfDeleteId;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl DeleteTitleLabel;
        protected global::System.Web.UI.WebControls.ImageButton DeleteCloseImageButton;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblDeleteQuestion;
        protected global::System.Web.UI.WebControls.Button butYesDelete;
        protected global::System.Web.UI.WebControls.Button butNoDelete;
    }
}
