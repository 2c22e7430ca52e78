namespace Renmenex.Contact.UI.Address
{
    public partial class PendingContactChanges
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected global::Renmenex.Contact.UI.Address.controls.TabBar BarWithTabs;
        protected global::System.Web.UI.WebControls.Label LabelError;
        protected global::System.Web.UI.WebControls.Label LabelMessage;
        protected global::System.Web.UI.WebControls.Label LblStepIndicator;
        protected global::System.Web.UI.WebControls.GridView GridViewContactsWithPendingChanges;
        protected global::System.Web.UI.WebControls.ObjectDataSource ObjectDSContactsWithPendingChanges;
        protected global::System.Web.UI.WebControls.Panel ComparisonTable;
        protected global::System.Web.UI.WebControls.Literal LblPropertyName;
        protected global::System.Web.UI.WebControls.Literal LblActiveContact;
        protected global::System.Web.UI.WebControls.Literal LblRequestedChange;
        protected global::System.Web.UI.WebControls.Literal LblValueToUse;
        protected global::System.Web.UI.WebControls.CheckBox NotUseEmptyFields;
        protected global::System.Web.UI.WebControls.Literal LblNotUseEmptyFields;
        protected global::System.Web.UI.WebControls.Repeater RepeaterComparisonValues;
        protected global::System.Web.UI.WebControls.Button btnContinueWithTheNextStep;
        protected global::System.Web.UI.WebControls.Button btnDeny;
        protected global::System.Web.UI.WebControls.Button btnSkipToTheNextStep;
        protected global::System.Web.UI.WebControls.Button btnCancel;
        protected global::System.Web.UI.WebControls.Panel CategoriesCombinerPanel;
        protected global::System.Web.UI.WebControls.Literal LblActiveContactCategories;
        protected global::System.Web.UI.WebControls.Literal LblRequestedChangeCategories;
        protected global::System.Web.UI.WebControls.Literal LblValueToUseCategories;
        protected global::Renmenex.Contact.UI.Controls.CategoriesV3 CategoriesBefore;
        protected global::Renmenex.Contact.UI.Controls.CategoriesV3 CategoriesInRequest;
        protected global::Renmenex.Contact.UI.Controls.CategoriesV3 CategoriesToApply;
        protected global::System.Web.UI.WebControls.Button btnAcceptCategories;
        protected global::System.Web.UI.WebControls.Button btnGoBackToCompareContact;
        protected global::System.Web.UI.WebControls.Button btnCancelCategories;
    }
}
