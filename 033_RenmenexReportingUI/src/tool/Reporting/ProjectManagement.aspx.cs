/*
 * Drives a tabbed project management page built from two MultiViews. LeftMultiView holds the forms
 * (project, accounting, search results, copy, contact search, service type, project search), and
 * RightView holds the search fields, project services or service list. The link buttons and the
 * events raised by the embedded user controls all switch views, move the "active" class between
 * tabs, and pass the project id from pf to subp and DLForm1. A data item on body (or a class set
 * on it directly) names the current submenu. Each handler ends by calling Update on the
 * UpdatePanels whose content it changed, so they are re-rendered in the partial postback.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.Reporting.UI.tool.Reporting.controls;
using Renmenex.Labelling;
using Renmenex.ContentUpdate;
using System.Web.Services;
using System.Web.Script.Services;


namespace Renmenex.Reporting.UI.tool.Reporting
{
    /// <summary>
    /// Summary description for ProjectManagement
    /// </summary>
    public partial class ProjectManagement : System.Web.UI.Page
    {
        /// <summary>
        /// Rebuilt on every request from MaskLanguage. Only Labelling uses it to read UI text.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        protected int MaskLanguage = 0;

        protected void Page_Load(object sender, EventArgs e)
        {

            // If the identity cannot supply a UI language, the exception is swallowed and language
            // 0 is used.
            try
            {
                MaskLanguage = Identity.UILanguageId;
            }
            catch
            {
            }
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

            // The first render shows the create tab: project form in left view 0, search fields in
            // right view 0, pf in new-project mode.
            if (!IsPostBack)
            {
                Labelling();

                //init left dialog
                LeftMultiView.ActiveViewIndex = 0;
                RightView.ActiveViewIndex = 0;
                pf.NewProject = true;
                CreateProjectTab.Attributes.Add("class", "active"); 
                body.Attributes.Add("class", "project_create");


                //init security
                InitSecurity();
            }
        }

        /// <summary>
        /// Init security
        /// </summary>
        private void InitSecurity()
        {
            // Users who are not accounting employees never see the accounting tab. Because this
            // runs only on the first load, the hidden state is carried through view state.
            if (!Utility.IsAccountingEmployee(Utility.GetIntranetUser(this.Page)))
            {
                VerbuchenTab.Visible = false;
            }
        }

        private void Labelling()
        {  
            TitleLabel.Text     = CULabelling.getString("VerwaltungLabel");
            CreateProjectLink.Text = CULabelling.getString("CreateProjectLabel");
            EditProjectLink.Text = CULabelling.getString("EditProjectLabel");
            VerbuchenLink.Text = CULabelling.getString("VerbuchenLabel");
            SearchLink.Text = CULabelling.getString("SearchLabel");
            ServiceTypeLink.Text = CULabelling.getString("DienstleistungenLabel");
        }

        /// <summary>
        /// Shared click handler for the five tab links. It resets every tab, then uses the sender
        /// to pick which views and submenu to show.
        /// </summary>
        protected void Tab_Click(object sender, EventArgs e)
        {
            // Attributes.Clear removes every attribute on each tab, not just class. Then only the
            // chosen tab gets "active" back.
            CreateProjectTab.Attributes.Clear();
            EditProjectTab.Attributes.Clear();
            VerbuchenTab.Attributes.Clear();
            SearchTab.Attributes.Clear();
            ServiceTypeTab.Attributes.Clear();
            // The subproject form is hidden by default. Only the edit branch shows it again.
            subp.Visible = false;
            RightView.Visible = true;

            // The branches are independent ifs, but sender matches at most one link, so at most
            // one branch runs.
            if (sender.Equals(CreateProjectLink))
            {  
                //show project form
                CreateProjectTab.Attributes.Add("class", "active");   
                LeftMultiView.ActiveViewIndex = 0;
                pf.NewProject = true;
                RightView.ActiveViewIndex = 0;
            }
            
            if (sender.Equals(EditProjectLink))
            {
                //update submenu
                scriptmanager1.RegisterDataItem(body, "project_edit");

                //show project form
                EditProjectTab.Attributes.Add("class", "active");   
                LeftMultiView.ActiveViewIndex = 0;
                pf.NewProject = false;
                subp.Visible = true;
                RightView.ActiveViewIndex = 1;
            }

            if (sender.Equals(ServiceTypeLink))
            {
                //update submenu
                scriptmanager1.RegisterDataItem(body, "services");

                //show service form
                ServiceTypeTab.Attributes.Add("class", "active");
                // Left view 5 is the service type form and right view 2 the service list, matching
                // the order the views are declared.
                LeftMultiView.ActiveViewIndex = 5;
                RightView.ActiveViewIndex = 2;

            }

            if (sender.Equals(VerbuchenLink))
            {
                //update submenu
                scriptmanager1.RegisterDataItem(body, "verbuchen");
                  
                VerbuchenTab.Attributes.Add("class", "active");
                // Left view 1 is the accounting form. SetCursor is called on it before the view
                // switch.
                AccountingForm.SetCursor();

                LeftMultiView.ActiveViewIndex = 1;                
                RightView.ActiveViewIndex = 0;                
            }

            if (sender.Equals(SearchLink))
            {
                //update submenu
                scriptmanager1.RegisterDataItem(body, "search");

                SearchTab.Attributes.Add("class", "active");
                LeftMultiView.ActiveViewIndex = 2;
                RightView.ActiveViewIndex = 0;
                // The result list stays hidden until ShowSearchResult fills it.
                result.Visible = false;
            }

            
            leftContent.Update();
            BottomPanel.Update();
            RightPanel.Update();            
        }

        /// <summary>
        /// Raised once pf has a project to edit. It switches to edit mode and points the subproject
        /// and service forms at pf.ProjectID.
        /// </summary>
        protected void changeview(object sender, object e)
        {
            CreateProjectTab.Attributes.Clear();
            EditProjectTab.Attributes.Clear();
            VerbuchenTab.Attributes.Clear();
            SearchTab.Attributes.Clear();
            EditProjectTab.Attributes.Add("class", "active"); 

            //update submenu
            if (scriptmanager1.IsInAsyncPostBack)
            {
                scriptmanager1.RegisterDataItem(body, "project_edit");
            }
            else
            {
                body.Attributes["class"] = "project_edit";
            }

            pf.NewProject = false;
            subp.Visible = true;
            RightView.ActiveViewIndex = 1;            
            
            //refresh subproject form
            subp.Mainproject_id = pf.ProjectID;
            DLForm1.Mainproject_id = pf.ProjectID;

            BottomPanel.Update();            
            RightPanel.Update();
        }

        /// <summary>
        /// Opens the project whose id arrives in e. It clears the search form, loads pf, and shows
        /// the project services view.
        /// </summary>
        protected void OpenProject(object sender, object e)
        {            
            SearchForm1.ClearForm();
            CreateProjectTab.Attributes.Clear();
            EditProjectTab.Attributes.Clear();
            VerbuchenTab.Attributes.Clear();
            SearchTab.Attributes.Clear();
            EditProjectTab.Attributes.Add("class", "active");            

            //update submenu
            scriptmanager1.RegisterDataItem(body, "project_edit");                              
            LeftMultiView.ActiveViewIndex = 0;
            // DienstleistungsView is right view index 1, the same view the other edit paths select
            // by number.
            RightView.SetActiveView(DienstleistungsView);
            RightView.Visible = true;
            pf.NewProject = false;
            subp.Visible = true;
            // The id must be assigned before FillFields, which loads the form for pf.ProjectID.
            pf.ProjectID = e.ToString();
            pf.FillFields();
            
            //refresh subproject form
            subp.Mainproject_id = pf.ProjectID;
            DLForm1.Mainproject_id = pf.ProjectID;
            subp.Visible = true;
                        
            leftContent.Update();            
            BottomPanel.Update();            
            RightPanel.Update();
        }

        /// <summary>
        /// Shows the copy form (left view 3) for the project id passed in e.
        /// </summary>
        protected void CopyProject(object sender, object e)
        {
            SearchForm1.ClearForm();
            LeftMultiView.ActiveViewIndex = 3;            
            CopyForm.ProjectID = e.ToString();
        }   

        /// <summary>
        /// Hides the right-hand search fields and refreshes both panels. ShowSearchfields reverses
        /// this.
        /// </summary>
        protected void HideSearchfields(object sender, object e)
        {
            RightView.Visible = false;
            RightPanel.Update();
            leftContent.Update();
        }

        protected void ShowSearchfields(object sender, object e)
        {
            RightView.Visible = true;
            RightPanel.Update();
            leftContent.Update();
        }

        /// <summary>
        /// e must be a DataSet whose first table holds the search hits. Exactly one row opens that
        /// project straight in edit mode. Zero or more than one row shows the result list.
        /// </summary>
        protected void ShowSearchResult(object sender, object e)
        {
            CreateProjectTab.Attributes.Clear();
            EditProjectTab.Attributes.Clear();
            VerbuchenTab.Attributes.Clear();
            SearchTab.Attributes.Clear();
            DataSet resultSet = ((DataSet)e);

            if (resultSet.Tables[0].Rows.Count == 1)
            {
                RightView.Visible = true;
                EditProjectTab.Attributes.Add("class", "active");

                //auto select zum bearbeiten ansicht
                scriptmanager1.RegisterDataItem(body, "project_edit");                              
                LeftMultiView.ActiveViewIndex = 0;                
                pf.NewProject = false;
                subp.Visible = true;
                RightView.ActiveViewIndex = 1;
                // The single hit supplies main_project_id, which then drives pf, subp and DLForm1
                // the same way OpenProject does.
                pf.ProjectID = resultSet.Tables[0].Rows[0]["main_project_id"].ToString();
                pf.FillFields();

                //refresh subproject form
                subp.Mainproject_id = pf.ProjectID;
                RightView.ActiveViewIndex = 1;
                DLForm1.Mainproject_id = pf.ProjectID;
                subp.Visible = true;

                BottomPanel.Update();
                leftContent.Update();
                RightPanel.Update();                
            } 
            else
            {
                SearchTab.Attributes.Add("class", "active");
                scriptmanager1.RegisterDataItem(body, "search");                              
                // The page index is reset so a new result set starts on its first page. The list
                // is limited to project results.
                result.ResetPageIndex(); 
                result.SetSearchMode(CompanySearch.SearchMode.OnlyProjectSearch);
                result.Result = ((DataSet)e);
                result.Visible = true;
                LeftMultiView.ActiveViewIndex = 2;
                RightView.ActiveViewIndex = 0;
                subp.Visible = false;
                RightView.Visible = false;

                BottomPanel.Update();                
                RightPanel.Update();
                leftContent.Update();
            }            
        }

        /// <summary>
        /// A sender of "1" returns to the project form (left view 0). Any other value returns to
        /// the accounting form (left view 1).
        /// </summary>
        protected void CloseSearchDialog(object sender, object e)
        {            
            RightView.Visible = true;
            RightPanel.Update();
            if (sender.ToString() == "1")
            {
                LeftMultiView.ActiveViewIndex = 0;
                leftContent.Update();
            }
            else
            {
                LeftMultiView.ActiveViewIndex = 1;
                leftContent.Update();
            }
        }

        /// <summary>
        /// The sender string is stored as the dialog's Source and e as its starting search text.
        /// Then left view 4 is shown.
        /// </summary>
        protected void SearchContact(object sender, object e)
        {
            searchdialog.Source = sender.ToString();
            searchdialog.InitialValue = e.ToString();

            //open search dialog
            LeftMultiView.ActiveViewIndex = 4;
            leftContent.Update();
         }

        /// <summary>
        /// Uses the same "1" rule as CloseSearchDialog to decide whether pf or AccountingForm
        /// receives the chosen contact id from e.
        /// </summary>
        protected void SearchResultSelected(object sender, object e)
        {
            if (sender.ToString() == "1")
            {
                LeftMultiView.ActiveViewIndex = 0;

                pf.SetContact(e.ToString());
                RightView.Visible = true;
                RightPanel.Update();
                leftContent.Update();
            }
            else
            {
                LeftMultiView.ActiveViewIndex = 1;

                AccountingForm.SetContact(e.ToString());
                RightView.Visible = true;
                RightPanel.Update();
                leftContent.Update();
            }
        }

        protected void ShowSimpleSearch(object sender, object e)
        {
            RightView.Visible = true;
            RightPanel.Update();
            leftContent.Update();
        }

        protected void ShowDetailSearch(object sender, object e)
        {
            RightView.Visible = false;
            RightPanel.Update();
            leftContent.Update();
        }

        protected void EditService(object sender, object e)
        {  
            ServiceForm1.LoadServicetype(e.ToString());
            leftContent.Update();
        }

        protected void SaveService(object sender, object e)
        {
            ServiceList1.BindGrid();
            leftContent.Update();
            RightPanel.Update();
        }

        /// <summary>
        /// Opens the project search (left view 6) limited to companyId. The sender becomes Source
        /// and e the initial search text.
        /// </summary>
        protected void SearchProject(object sender, object e, Object companyId)
        {         
            PSForm.CompanyId = companyId.ToString();           
            PSForm.Source = sender.ToString();

            PSForm.InitialValue = (e.ToString());
            LeftMultiView.ActiveViewIndex = 6;
            leftContent.Update();
        }

        /// <summary>
        /// Hands the picked project id to the accounting form and returns to it (left view 1).
        /// </summary>
        protected void ProjectSelected(object sender, object e)
        {
            AccountingForm.SetProject(e.ToString());
            LeftMultiView.ActiveViewIndex = 1;

            RightView.Visible = true;
            RightPanel.Update();
            leftContent.Update();
        }

        /// <summary>
        /// Returns to the create tab with the subproject form hidden. It does not change
        /// pf.NewProject.
        /// </summary>
        protected void NewContact(object sender, object e)
        {
            CreateProjectTab.Attributes.Clear();
            EditProjectTab.Attributes.Clear();
            VerbuchenTab.Attributes.Clear();
            SearchTab.Attributes.Clear();
            CreateProjectTab.Attributes.Add("class", "active");

            //update submenu
            scriptmanager1.RegisterDataItem(body, "project_create");                              
            LeftMultiView.ActiveViewIndex = 0;
            RightView.ActiveViewIndex = 0;
            RightView.Visible = true;
            subp.Visible = false;

            BottomPanel.Update();            
            RightPanel.Update();
            leftContent.Update();
        }
        
        /// <summary>
        /// Reloads the project form's service drop-down list, for example after the service types
        /// have changed.
        /// </summary>
        protected void RefreshProjectServices(object sender, object e)
        {
            pf.RefreshServiceDDL();  
            leftContent.Update();
        }
    }
}
