namespace Renmenex.Contact.UI.Address {
    
    
    public partial class PendingContactDeletions {
        
        /// <summary>
        /// Head1 control.
        /// </summary>
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        /// <summary>
        /// form1 control.
        /// </summary>
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        /// <summary>
        /// TitleLabel control.
        /// </summary>
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        /// <summary>
        /// BarWithTabs control.
        /// </summary>
        protected global::Renmenex.Contact.UI.Address.controls.TabBar BarWithTabs;
        /// <summary>
        /// LabelError control.
        /// </summary>
        protected global::System.Web.UI.WebControls.Label LabelError;
        /// <summary>
        /// LabelMessage control.
        /// </summary>
        protected global::System.Web.UI.WebControls.Label LabelMessage;
        /// <summary>
        /// LblStepIndicator control.
        /// </summary>
        protected global::System.Web.UI.WebControls.Label LblStepIndicator;
        /// <summary>
        /// GridViewContactDeletionsToApprove control.
        /// </summary>
        protected global::System.Web.UI.WebControls.GridView GridViewContactDeletionsToApprove;
        /// <summary>
        /// ObjectDSPendingContactDeletions control.
        /// </summary>
        protected global::System.Web.UI.WebControls.ObjectDataSource ObjectDSPendingContactDeletions;
        /// <summary>
        /// ComparisionTable control.
        /// </summary>
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl ComparisionTable;
        /// <summary>
        /// LblPropertyName control.
        /// </summary>
        protected global::System.Web.UI.WebControls.Literal LblPropertyName;
        /// <summary>
        /// RepeaterComparisionValues control.
        /// </summary>
        protected global::System.Web.UI.WebControls.Repeater RepeaterComparisionValues;
        /// <summary>
        /// btnAccept control.
        /// </summary>
        protected global::System.Web.UI.WebControls.Button btnAccept;
        /// <summary>
        /// btnDeny control.
        /// </summary>
        protected global::System.Web.UI.WebControls.Button btnDeny;
        /// <summary>
        /// btnCancel control.
        /// </summary>
        protected global::System.Web.UI.WebControls.Button btnCancel;
    }
}
