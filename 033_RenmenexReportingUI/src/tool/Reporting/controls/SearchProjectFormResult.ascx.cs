/*
 * Shows a project search result DataSet in a paged grid and lets the user open or copy a project
 * or toggle the search fields. Assigning Result binds the grid at once through InitGrid, which
 * picks column visibility from the div's class attribute and rechecks the user's project-manager
 * status before binding. Each paging handler first sets PageIndex, then reruns Project.Search with
 * the six strings kept in Session under searcharray and assigns the new DataSet to Result, so
 * paging does nothing without that entry. SetSearchMode and SearchFields_Click keep the div class,
 * the toggle button's CommandArgument and the visible columns in step and report changes through
 * ShowFields or HideFields.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Xml.Linq;
using Renmenex.Reporting;
using Renmenex.Labelling;
using Renmenex.ContentUpdate;


#endregion

namespace Renmenex.Reporting.UI.tool.Reporting.controls
{
    public partial class SearchProjectFormResult : System.Web.UI.UserControl
    {
        #region Properties & Fields

        /// <summary>
        /// Last assigned result; the grid is bound from it only through the Result setter.
        /// </summary>
        private DataSet mResult;
        public DataSet Result
        {
            get
            {
                return mResult;
            }
            set
            {
                mResult = value;
                // Binding here fires SearchResultGrid_RowDataBound, which reads CULabelling, so
                // Result must be assigned after this control's Page_Load has created it.
                this.InitGrid();
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Any value other than 1 takes the second branch. Only the div class, the button's
        /// CommandArgument and its text change here; the columns follow the class when InitGrid
        /// next binds, while SearchFields_Click sets them itself.
        /// </summary>
        public void SetSearchMode(int mode)
        {
            if (mode == 1)
            {
                this.SearchFields.CommandArgument = "1";
                this.SearchFields.Text = CULabelling.getString("SuchfelderausblendenLabel");
                this.düdeldüdiv.Attributes["class"] = "searchSimple";
            }
            else
            {
                this.düdeldüdiv.Attributes["class"] = "searchExtended";
                this.SearchFields.CommandArgument = "0";
                this.SearchFields.Text = CULabelling.getString("SuchfeldereinblendenLabel");
            }
        }

        #endregion

        #region Events

        /// <summary>
        /// Handlers are kept in private delegate fields through explicit add and remove accessors
        /// using Delegate.Combine and Delegate.Remove; the control invokes these fields directly.
        /// </summary>
        private Delegates.ActionEventHandler openprojectEvent;
        public event Delegates.ActionEventHandler OpenProject
        {
            add { openprojectEvent = (Delegates.ActionEventHandler)System.Delegate.Combine(openprojectEvent, value); }
            remove { openprojectEvent = (Delegates.ActionEventHandler)System.Delegate.Remove(openprojectEvent, value); }
        }

        private Delegates.ActionEventHandler projectcopyEvent;
        public event Delegates.ActionEventHandler ProjectCopy
        {
            add { projectcopyEvent = (Delegates.ActionEventHandler)System.Delegate.Combine(projectcopyEvent, value); }
            remove { projectcopyEvent = (Delegates.ActionEventHandler)System.Delegate.Remove(projectcopyEvent, value); }
        }

        private Delegates.ActionEventHandler hidefieldsEvent;
        public event Delegates.ActionEventHandler HideFields
        {
            add { hidefieldsEvent = (Delegates.ActionEventHandler)System.Delegate.Combine(hidefieldsEvent, value); }
            remove { hidefieldsEvent = (Delegates.ActionEventHandler)System.Delegate.Remove(hidefieldsEvent, value); }
        }

        private Delegates.ActionEventHandler showfieldsEvent;
        public event Delegates.ActionEventHandler ShowFields
        {
            add { showfieldsEvent = (Delegates.ActionEventHandler)System.Delegate.Combine(showfieldsEvent, value); }
            remove { showfieldsEvent = (Delegates.ActionEventHandler)System.Delegate.Remove(showfieldsEvent, value); }
        }
        #endregion

        #region VariableDeclaration

        /// <summary>
        /// Recreated by each Page_Load; Labelling, SetSearchMode and row binding read it.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        protected int MaskLanguage;

        #endregion

        /// <summary>
        /// Refreshed in InitGrid before each bind and read in SearchResultGrid_RowDataBound; false
        /// hides the copy button on every row.
        /// </summary>
        private bool IsAdmin;

        #region SearchFunctions

        /// <summary>
        /// A failed read of the UI language is ignored and leaves MaskLanguage at 0; CULabelling is
        /// rebuilt on every request because the row-binding and click handlers use it, while the
        /// texts are set only on first load.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {
                MaskLanguage = Identity.UILanguageId;

            }
            catch
            {
            }

            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

            //Wenn noch nicht geladen
            if (!IsPostBack)
            {
                this.Labelling();
            }
        }

        /// <summary>
        /// The header order fixes the column indexes used elsewhere: 0 project, 1 company, 2 city,
        /// 3 from, 4 to, 5 status; columns 2 to 5 are the ones hidden in the searchSimple layout.
        /// </summary>
        private void Labelling()
        {
            SearchResultGrid.Columns[0].HeaderText = CULabelling.getString("ProjectLabel");
            SearchResultGrid.Columns[1].HeaderText = CULabelling.getString("Firma+Zusatzlabel");
            SearchResultGrid.Columns[2].HeaderText = CULabelling.getString("CityLabel");
            SearchResultGrid.Columns[3].HeaderText = CULabelling.getString("FromLabel");
            SearchResultGrid.Columns[4].HeaderText = CULabelling.getString("ToLabel");
            SearchResultGrid.Columns[5].HeaderText = CULabelling.getString("StatusLabel");

            SearchFields.Text = CULabelling.getString("SuchfeldereinblendenLabel");
            Title.InnerText = CULabelling.getString("SuchergebnisseLabel");
        }

        private void InitGrid()
        {
            // Checked before DataBind so every row bound in this pass sees the current user's
            // rights.
            IsAdmin = Utility.IsProjectManager(Utility.GetIntranetUser(this.Page));
            // With the searchSimple class only the first two columns stay visible; any other
            // class, including none, shows all six.
            if (this.düdeldüdiv.Attributes["class"] == "searchSimple")
            {
                this.SearchResultGrid.Columns[2].Visible = false;
                this.SearchResultGrid.Columns[3].Visible = false;
                this.SearchResultGrid.Columns[4].Visible = false;
                this.SearchResultGrid.Columns[5].Visible = false;
            }
            else
            {
                this.SearchResultGrid.Columns[2].Visible = true;
                this.SearchResultGrid.Columns[3].Visible = true;
                this.SearchResultGrid.Columns[4].Visible = true;
                this.SearchResultGrid.Columns[5].Visible = true;
            }

            SearchResultGrid.DataSource = mResult;
            // main_project_id is the data key that EditProject and CopyProject look up by row
            // index.
            SearchResultGrid.DataKeyNames = new string[] { "main_project_id" };
            SearchResultGrid.DataBind();
        }

        protected void SearchResultGrid_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                Literal Statusname = (Literal)e.Row.FindControl("StatusLiteral");
                DataRowView myData = (DataRowView)e.Row.DataItem;
                // The status text key is built from the row's state id, e.g. project_state_type_id
                // 3 gives the key ProjectStatus3Label.
                Statusname.Text = CULabelling.getString("ProjectStatus" + myData["project_state_type_id"] + "Label");
                ImageButton EditButton = (ImageButton)e.Row.FindControl("EditButton");
                ImageButton CopyButton = (ImageButton)e.Row.FindControl("CopyButton");

                EditButton.AlternateText = CULabelling.getString("EditEntryButton");
                CopyButton.AlternateText = CULabelling.getString("CopyProjectButton");

                // Both buttons carry the row's index on the current page, which is the DataKeys
                // index that EditProject and CopyProject parse back.
                EditButton.CommandArgument = e.Row.RowIndex.ToString();
                CopyButton.CommandArgument = e.Row.RowIndex.ToString();

                if (!IsAdmin)
                {
                    CopyButton.Visible = false;
                }
            }
            if (e.Row.RowType == DataControlRowType.Pager)
            {
                ImageButton Back = (ImageButton)e.Row.FindControl("BackButton");
                ImageButton Next = (ImageButton)e.Row.FindControl("NextButton");

                Back.AlternateText = CULabelling.getString("PreviousPageButton");
                Next.AlternateText = CULabelling.getString("NextPageButton");

                // Next is disabled with the hellblau image on the last page and Back on the first,
                // so a single page disables both.
                if (this.SearchResultGrid.PageIndex == this.SearchResultGrid.PageCount - 1)
                {
                    Next.ImageUrl = "~/tool/img/leistungserfassung/cu_icon_next_12px_hellblau.gif";
                    Next.Enabled = false;
                }
                else
                {
                    Next.ImageUrl = "~/tool/img/leistungserfassung/cu_icon_next_12px_blau.gif";
                    Next.Enabled = true;
                }
                if (this.SearchResultGrid.PageIndex == 0)
                {
                    Back.Enabled = false;
                    Back.ImageUrl = "~/tool/img/leistungserfassung/cu_icon_back_12px_hellblau.gif";
                }
                else
                {
                    Back.Enabled = true;
                    Back.ImageUrl = "~/tool/img/leistungserfassung/cu_icon_back_12px_blau.gif";
                }
            }
        }

        protected void EditProject(object sender, CommandEventArgs e)
        {
            // Raises OpenProject with a null sender and the clicked row's main_project_id as data.
            this.openprojectEvent(null, this.SearchResultGrid.DataKeys[int.Parse(e.CommandArgument.ToString())][0]);
        }

        protected void CopyProject(object sender, CommandEventArgs e)
        {
            this.projectcopyEvent(null, this.SearchResultGrid.DataKeys[int.Parse(e.CommandArgument.ToString())][0]);
        }

        protected void SearchResultGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
        {
            // Without the stored search criteria the page change is ignored; otherwise PageIndex
            // is set before Result because the setter binds at once.
            if (Session["searcharray"] != null)
            {
                SearchResultGrid.PageIndex = e.NewPageIndex;

                // The six stored strings are passed to Project.Search in their stored order, so
                // the session array must hold at least six entries.
                string[] ret = (string[])Session["searcharray"];
                DataSet res = Project.Search(ret[0], ret[1], ret[2], ret[3], ret[4], ret[5]);
                Result = res;
            }
        }

        protected void SearchResultGrid_DataBound(object sender, EventArgs e)
        {
            GridViewRow pagerRow = SearchResultGrid.BottomPagerRow;

            if (pagerRow != null)
            {

                // Zero-based page indexes for the pager links, e.g. PageCount 4 gives 0 to 3.
                List<int> pages = new List<int>();

                for (int i = 0; i < SearchResultGrid.PageCount; i++)
                {
                    pages.Add(i);
                }
                Repeater rpt = (Repeater)pagerRow.FindControl("LinkRepeater");

                rpt.DataSource = pages;
                rpt.DataBind();
            }
        }

        /// <summary>
        /// Link text is the index plus one, CommandArgument the zero-based index read back by
        /// lb_Click, and the current page is marked active.
        /// </summary>
        protected void Pager_DataBound(object sender, RepeaterItemEventArgs e)
        {
            if (e.Item.ItemType == ListItemType.AlternatingItem |
              e.Item.ItemType == ListItemType.Item)
            {
                string pageNumber = e.Item.DataItem.ToString();

                LinkButton lb = (LinkButton)e.Item.FindControl("PageLink");

                lb.CommandArgument = pageNumber;

                lb.Text = (int.Parse(pageNumber) + 1).ToString();

                if (SearchResultGrid.PageIndex == int.Parse(pageNumber))
                {
                    lb.CssClass = "active";
                }
            }
        }

        protected void lb_Click(object sender, EventArgs e)
        {
            if (Session["searcharray"] != null)
            {
                LinkButton button = (LinkButton)sender;

                SearchResultGrid.PageIndex = int.Parse(button.CommandArgument);

                string[] ret = (string[])Session["searcharray"];
                DataSet res = Project.Search(ret[0], ret[1], ret[2], ret[3], ret[4], ret[5]);
                this.Result = res;
            }
        }

        protected void BackButton_Click(object sender, ImageClickEventArgs e)
        {
            // Moves back only when a previous page exists; the new page needs a fresh result to
            // bind, so the stored search is run again.
            if ((Session["searcharray"] != null) && (SearchResultGrid.PageIndex > 0))
            {
                this.SearchResultGrid.PageIndex -= 1;

                string[] ret = (string[])Session["searcharray"];
                DataSet res = Project.Search(ret[0], ret[1], ret[2], ret[3], ret[4], ret[5]);
                this.Result = res;
            }
        }

        protected void NextButton_Click(object sender, ImageClickEventArgs e)
        {
            // The upper bound is PageCount - 1; on the last page the click does nothing.
            if ((Session["searcharray"] != null) && (this.SearchResultGrid.PageIndex < this.SearchResultGrid.PageCount - 1))
            {
                this.SearchResultGrid.PageIndex += 1;

                string[] ret = (string[])Session["searcharray"];
                DataSet res = Project.Search(ret[0], ret[1], ret[2], ret[3], ret[4], ret[5]);
                this.Result = res;
            }
        }

        /// <summary>
        /// Only sets the index, without rebinding; calling it before assigning a new Result makes
        /// that result start on the first page.
        /// </summary>
        public void ResetPageIndex()
        {
            SearchResultGrid.PageIndex = 0;
        }

        protected void SearchFields_Click(object sender, EventArgs e)
        {
            // CommandArgument is empty until SetSearchMode first runs, so the first click counts
            // as "0". Example: "" gives mode 1, argument "1", ShowFields and columns 2 to 5
            // hidden; the next click gives mode 2, argument "0", HideFields and all columns shown.
            if (this.SearchFields.CommandArgument == "" || this.SearchFields.CommandArgument == "0")
            {
                this.SetSearchMode(1);
                this.showfieldsEvent(null, null);

                // Columns are set here directly because this click does not rebind; they match
                // what InitGrid would choose for the new class.
                this.SearchResultGrid.Columns[2].Visible = false;
                this.SearchResultGrid.Columns[3].Visible = false;
                this.SearchResultGrid.Columns[4].Visible = false;
                this.SearchResultGrid.Columns[5].Visible = false;
            }
            else
            {
                this.SetSearchMode(2);
                this.hidefieldsEvent(null, null);

                this.SearchResultGrid.Columns[2].Visible = true;
                this.SearchResultGrid.Columns[3].Visible = true;
                this.SearchResultGrid.Columns[4].Visible = true;
                this.SearchResultGrid.Columns[5].Visible = true;
            }

        }

        #endregion
    }
}
