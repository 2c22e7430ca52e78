namespace Renmenex.Contact.UI.Address
{
    public partial class PendingContactDeleteMutations
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected global::Renmenex.Contact.UI.Address.controls.TabBar BarWithTabs;
        protected global::System.Web.UI.WebControls.Label LabelError;
        protected global::System.Web.UI.WebControls.Label LabelMessage;
        protected global::System.Web.UI.WebControls.Label LblStepIndicator;
        protected global::System.Web.UI.WebControls.GridView GridViewContactMutationsToApprove;
        protected global::System.Web.UI.WebControls.ObjectDataSource ObjectDSPendingContactDeleteMutations;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl searchPart;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl commentDisplayingPart;
        protected global::System.Web.UI.WebControls.Label lblCommentaryOfSelectedRequest;
        protected global::System.Web.UI.WebControls.TextBox tbCommentaryOfSelectedRequest;
        protected global::Renmenex.Contact.UI.Address.controls.SearchAddressForMutation searchAddress;
        protected global::System.Web.UI.WebControls.Button btnDeleteHis;
        protected global::System.Web.UI.WebControls.Button btnCancelLeftSide;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl ComparisionTable;
        protected global::System.Web.UI.WebControls.Literal LblPropertyName;
        protected global::System.Web.UI.WebControls.Repeater RepeaterComparisionValues;
        protected global::System.Web.UI.WebControls.Button btnAccept;
        protected global::System.Web.UI.WebControls.Button btnDeny;
        protected global::System.Web.UI.WebControls.Button btnCancel;
    }
}
