namespace Renmenex.Reporting.UI.tool.Reporting
{
    public partial class ProjectManagement
    {
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl body;

        protected global::System.Web.UI.HtmlControls.HtmlForm form1;

        protected global::AjaxControlToolkit.ToolkitScriptManager scriptmanager1;

        protected global::System.Web.UI.WebControls.Label TitleLabel;

        protected global::System.Web.UI.UpdatePanel TabPanel;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl CreateProjectTab;

        protected global::System.Web.UI.WebControls.LinkButton CreateProjectLink;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl EditProjectTab;

        protected global::System.Web.UI.WebControls.LinkButton EditProjectLink;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl ServiceTypeTab;

        protected global::System.Web.UI.WebControls.LinkButton ServiceTypeLink;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl VerbuchenTab;

        protected global::System.Web.UI.WebControls.LinkButton VerbuchenLink;

        protected global::System.Web.UI.HtmlControls.HtmlGenericControl SearchTab;

        protected global::System.Web.UI.WebControls.LinkButton SearchLink;

        protected global::System.Web.UI.UpdatePanel leftContent;

        protected global::System.Web.UI.WebControls.MultiView LeftMultiView;

        protected global::System.Web.UI.WebControls.View ProjectView;

        protected global::Renmenex.Reporting.UI.tool.Reporting.controls.projectform pf;

        protected global::System.Web.UI.WebControls.View VerbuchenView;

        protected global::Renmenex.Reporting.UI.tool.Reporting.controls.AccountForm AccountingForm;

        protected global::System.Web.UI.WebControls.View SearchResultView;

        protected global::Renmenex.Reporting.UI.tool.Reporting.controls.SearchProjectFormResult result;

        protected global::System.Web.UI.WebControls.View CopyProjectView;

        protected global::Renmenex.Reporting.UI.tool.Reporting.controls.CopyProjectForm CopyForm;

        protected global::System.Web.UI.WebControls.View SearchView;

        protected global::Renmenex.Reporting.UI.tool.Reporting.controls.CompanySearch searchdialog;

        protected global::System.Web.UI.WebControls.View DLForm;

        protected DienstleistungsForm ServiceForm1;

        protected global::System.Web.UI.WebControls.View ProjectSearchView;

        protected global::Renmenex.Reporting.UI.tool.Reporting.controls.ProjectSearch PSForm;

        protected global::System.Web.UI.UpdatePanel RightPanel;

        protected global::System.Web.UI.WebControls.MultiView RightView;

        protected global::System.Web.UI.WebControls.View Search_View;

        protected global::Renmenex.Reporting.UI.tool.Reporting.controls.SearchProjectForm SearchForm1;

        protected global::System.Web.UI.WebControls.View DienstleistungsView;

        protected global::Renmenex.Reporting.UI.tool.Reporting.controls.ProjectServiceForm DLForm1;

        protected global::System.Web.UI.WebControls.View ServiceListView;

        protected DienstleistungsList ServiceList1;

        protected global::System.Web.UI.UpdatePanel BottomPanel;

        protected global::Renmenex.Reporting.UI.tool.Reporting.controls.SubProjectForm subp;
    }
}
