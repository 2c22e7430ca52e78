namespace Renmenex.ProductAdmin
{
    public partial class ps_SpecificationType
    {
        protected global::System.Web.UI.WebControls.HiddenField hfSpecificationTypeID;
        protected global::System.Web.UI.WebControls.Label lblMessage;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblTypeName;
        protected global::System.Web.UI.WebControls.TextBox txtTypeName;
        protected global::System.Web.UI.WebControls.RequiredFieldValidator rfvTypeName;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblStatus;
        protected global::System.Web.UI.WebControls.DropDownList ddlStatus;
        protected global::System.Web.UI.WebControls.RequiredFieldValidator rfvStatus;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl lblPosition;
        protected global::System.Web.UI.WebControls.TextBox txtPosition;
        protected global::System.Web.UI.WebControls.RangeValidator ranPosition;
        protected global::System.Web.UI.WebControls.Button btnSave;
        protected global::System.Web.UI.WebControls.Button btnNewEntry;
        protected global::System.Web.UI.WebControls.Button btnReset;
        protected global::System.Web.UI.WebControls.Button btnDelete;
        protected global::System.Web.UI.WebControls.GridView gvSpecificationType;
        protected global::System.Web.UI.WebControls.Panel pnlComfirmDelete;
        protected global::System.Web.UI.WebControls.Label lblConfirmDelete;
        protected global::System.Web.UI.WebControls.ImageButton ImageButton4;
        protected global::System.Web.UI.WebControls.Literal lblConfirmDeleteEntry;
        protected global::System.Web.UI.WebControls.Button btnComfirmDelete_Delete;
        protected global::System.Web.UI.WebControls.Button btnComfirmDelete_Cancel;
    }
}
