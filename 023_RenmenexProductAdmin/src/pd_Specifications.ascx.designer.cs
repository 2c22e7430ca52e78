namespace Renmenex.ProductAdmin
{
    public partial class pd_Specifications
    {
        protected global::System.Web.UI.WebControls.Label lblMessage;
        protected global::System.Web.UI.WebControls.Button btnNewEntry;
        protected global::System.Web.UI.WebControls.Panel pnFields;
        protected global::System.Web.UI.WebControls.HiddenField hfProductSpecificationID;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl ulInput;
        protected global::System.Web.UI.WebControls.Literal ltType;
        protected global::System.Web.UI.WebControls.TextBox txtType;
        protected global::System.Web.UI.WebControls.RequiredFieldValidator rfvType;
        protected global::System.Web.UI.WebControls.HiddenField hfTypeID;
        protected global::System.Web.UI.WebControls.Button btnChangeType;
        protected global::System.Web.UI.WebControls.Literal ltSpecification;
        protected global::System.Web.UI.WebControls.TextBox txtSpecification;
        protected global::System.Web.UI.WebControls.RequiredFieldValidator rfvSpecification;
        protected global::System.Web.UI.WebControls.HiddenField hfSpecificationID;
        protected global::System.Web.UI.WebControls.Literal ltPosition;
        protected global::System.Web.UI.WebControls.TextBox txtPosition;
        protected global::System.Web.UI.WebControls.RangeValidator ranPosition;
        protected global::System.Web.UI.WebControls.Button btnSave;
        protected global::System.Web.UI.WebControls.Button btnCancel;
        protected global::System.Web.UI.WebControls.Button btnDelete;
        protected global::System.Web.UI.WebControls.GridView gvSpecification;
        protected global::System.Web.UI.WebControls.Panel pnlComfirmDelete;
        protected global::System.Web.UI.WebControls.Label lblConfirmDelete;
        protected global::System.Web.UI.WebControls.ImageButton ImageButton4;
        protected global::System.Web.UI.WebControls.Literal lblConfirmDeleteEntry;
        protected global::System.Web.UI.WebControls.Button btnComfirmDelete_Delete;
        protected global::System.Web.UI.WebControls.Button btnComfirmDelete_Cancel;
        protected global::System.Web.UI.WebControls.Literal ltSpecTypeData;
        protected global::System.Web.UI.WebControls.Literal ltSpecData;
    }
}
