namespace Renmenex.Contact.UI.Address
{
    public partial class CategoriesAdmin
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected global::System.Web.UI.HtmlControls.HtmlForm standard;
        protected global::Renmenex.Contact.UI.Address.controls.TabBar TabBar1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitlePartLabel;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblNumber;
        protected global::System.Web.UI.WebControls.TextBox txt_Nr;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblNotation;
        protected global::System.Web.UI.WebControls.TextBox txt_name;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblLanguage;
        protected global::System.Web.UI.WebControls.DropDownList ddl_fk_language_id;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblStatus;
        protected global::System.Web.UI.WebControls.DropDownList ddl_status;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblShowStatus;
        protected global::System.Web.UI.WebControls.DropDownList ddl_ShowStatus;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblShowExpiration;
        protected global::System.Web.UI.WebControls.DropDownList ddl_ShowExpiration;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblShowRights;
        protected global::System.Web.UI.WebControls.DropDownList ddl_ShowRights;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl liEditText;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblEditText;
        protected global::System.Web.UI.WebControls.CheckBox chkEditText;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblError;
        protected global::System.Web.UI.WebControls.Button butSave;
        protected global::System.Web.UI.WebControls.Button butDelete;
        protected global::System.Web.UI.WebControls.Button butClear;
        protected global::System.Web.UI.WebControls.DataGrid TableGrid;
        protected global::System.Web.UI.WebControls.Panel Question;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl DeleteTitleLabel;
        protected global::System.Web.UI.WebControls.ImageButton DeleteCloseImageButton;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblDeleteQuestion;
        protected global::System.Web.UI.WebControls.Button butYesDelete;
        protected global::System.Web.UI.WebControls.Button butNoDelete;
    }
}
