/*
 * Lets the user look up projects: a text box and three check boxes (project, customer, city)
 * choose which fields the text is matched against, and Search sends it to Project.Search and binds
 * the results to a paged grid. Settings live in ViewState so they survive postbacks, and every
 * paging action rebinds by calling Search again with the new PageIndex. Picking a row puts the
 * project's contact in Session and raises ProjectSelected with Source and the project id. Other
 * events report closing and switching between the simple and extended views, and the pager's
 * numbered links come from a repeater filled after each bind.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using Renmenex.Reporting;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;

namespace Renmenex.Reporting.UI.tool.Reporting.controls
{
    public partial class ProjectSearch : System.Web.UI.UserControl
    {
        /// <summary>
        /// Created on every Page_Load from MaskLanguage; all visible texts are looked up through
        /// it.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// UI language id read in Page_Load; a new control instance starts at 0, and that value
        /// stays if the read throws.
        /// </summary>
        protected int MaskLanguage;

        /// <summary>
        /// Identifier of the caller, passed back as the first argument of Close and
        /// ProjectSelected.
        /// </summary>
        public string Source
        {
            get { return ViewState["source"].ToString(); }
            set { ViewState.Add("source", value); }
        }

        /// <summary>
        /// Setting this fills the search box, restores the default field choice and first page, and
        /// runs the search at once, so results show without a click.
        /// </summary>
        public string InitialValue
        {
            get { return ViewState["init"].ToString(); }
            set
            {
                ViewState.Add("init", value);
                this.SearchBox.Text = value;

                ResetFields();
                Search();
            }
        }

        /// <summary>
        /// Falls back to "0" when never set and is passed to Project.Search as is.
        /// </summary>
        public string CompanyId
        {
          get { return (this.ViewState["CompanyId"] == null) ? "0" : this.ViewState["CompanyId"].ToString(); }
          set { this.ViewState.Add("CompanyId", value); }
        }

        /// <summary>
        /// "1" limits the search to active projects and makes Search read the report start date
        /// from Session; any other value, including the "0" default, does not.
        /// </summary>
        public string OnlyActive
        {
            get { return (this.ViewState["active"] == null) ? "0" : this.ViewState["active"].ToString(); }
            set { this.ViewState.Add("active", value); }
        }

        public event Delegates.ActionEventHandler Close;
        public event Delegates.ActionEventHandler DetailSearch;
        public event Delegates.ActionEventHandler SimpleSearch;
        public event Delegates.ActionEventHandler ProjectSelected;

        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            }
            catch (Exception exc)
            {
            };

            CULabelling = new Renmenex.Labelling.Labelling(this.MaskLanguage);

            // Labelling runs only on the first request; the assigned texts are then carried by the
            // controls' view state.
            if (!IsPostBack)
            {
                this.Labelling();
            };
        }

        /// <summary>
        /// Defaults used when a new initial value arrives: match project names only and show the
        /// first page.
        /// </summary>
        private void ResetFields()
        {
            this.ProjektBox.Checked = true;
            this.KundeBox.Checked = OrtBox.Checked = false;
            this.ResultGrid.PageIndex = 0;
        }

        private void Labelling()
        {
            CloseButton.Text = CULabelling.getString("CancelButton");
            erweiterteSucheButton.Text = CULabelling.getString("erweitertesuchebutton");
            title.InnerText = CULabelling.getString("ProjektSuchenLabel");
            KundeLabel.Text = CULabelling.getString("KundeLabel");
            OrtLabel.Text = CULabelling.getString("CityLabel");
            ProjektLabel.Text = CULabelling.getString("ProjectLabel");
            ResultGrid.Columns[0].HeaderText = CULabelling.getString("ProjectLabel");
            ResultGrid.Columns[1].HeaderText = CULabelling.getString("Firma+Zusatzlabel");
            ResultGrid.Columns[2].HeaderText = CULabelling.getString("CityLabel");
            ResultGrid.Columns[3].HeaderText = CULabelling.getString("ZeitvonLabel");
            ResultGrid.Columns[4].HeaderText = CULabelling.getString("BisLabel");
            ResultGrid.Columns[5].HeaderText = CULabelling.getString("StatusLabel");
            SearchImage.AlternateText = CULabelling.getString("SearchButton");
        }

        protected void CloseButton_Click(object sender, EventArgs e)
        {
            Close(Source, null);
        }

        protected void SearchImage_Click(object sender, ImageClickEventArgs e)
        {
            Search();
        }

        /// <summary>
        /// Builds one filter value per checked box from the same text and leaves unchecked ones
        /// empty. For example, with only ProjektBox checked, "O'Neil" becomes projectName "O''Neil"
        /// while customer and city stay "". An empty search box clears the grid instead of
        /// querying.
        /// </summary>
        private void Search()
        {
            if (this.SearchBox.Text.Length > 0)
            {
                string customer = "";
                string city = "";
                string projectName = "";
                string OnlyActivefilter = "";

                if (this.KundeBox.Checked)
                {
                    customer = this.SearchBox.Text.Replace("'", "''");
                }

                if (this.OrtBox.Checked)
                {
                    city = this.SearchBox.Text.Replace("'", "''");
                }

                if (this.ProjektBox.Checked)
                {
                    projectName = this.SearchBox.Text.Replace("'", "''");
                }

                if (OnlyActive == "1")
                {
                    OnlyActivefilter = Session["reportStartDate"].ToString();
                }
                    

                DataSet ds = Project.Search(customer,projectName,city,OnlyActivefilter,"","",CompanyId,OnlyActive);
                // DataKeyNames makes DataKeys hold main_project_id, which
                // ResultGrid_SelectedIndexChanging reads to identify the chosen row.
                ResultGrid.DataKeyNames = new string[] { "main_project_id" };
                ResultGrid.DataSource = ds;
                ResultGrid.DataBind();

                // The message is cleared on every hit so an earlier "nothing found" text does not
                // remain.
                if (ds.Tables[0].Rows.Count > 0)
                {
                    NoResultMessage.Text = "";
                }
                else
                {
                    NoResultMessage.Text = CULabelling.getString("SearchNothingFoundMessage");                        
                }
            }
            else
            {
                ResultGrid.DataSource = null;
                ResultGrid.DataBind();
            }
        }

        /// <summary>
        /// Uses the visibility of column 2 as the current state to toggle between simple and
        /// extended views. Columns 2 to 5 are shown or hidden together, and the button text names
        /// the view it will switch to next.
        /// </summary>
        protected void erweiterteSucheButton_Click(object sender, EventArgs e)
        {
            if (ResultGrid.Columns[2].Visible)
            {
                erweiterteSucheButton.Text = CULabelling.getString("erweitertesuchebutton");
                ResultGrid.Columns[2].Visible = false;
                ResultGrid.Columns[3].Visible = false;
                ResultGrid.Columns[4].Visible = false;
                ResultGrid.Columns[5].Visible = false;
                this.SearchDiv.Attributes["class"] = "simple project";

                SimpleSearch(null, null);
            }
            else
            {
                erweiterteSucheButton.Text = CULabelling.getString("einfachesuchelabel");
                ResultGrid.Columns[2].Visible = true;
                ResultGrid.Columns[3].Visible = true;
                ResultGrid.Columns[4].Visible = true;
                ResultGrid.Columns[5].Visible = true;
                this.SearchDiv.Attributes["class"] = "extended project";
                // Results are rebound before DetailSearch is raised; the simple branch raises
                // SimpleSearch without rebinding.
                Search();
                DetailSearch(null, null);
            }
        }

        /// <summary>
        /// Reached through the row click script built in ResultGrid_RowDataBound, which sends
        /// Select$ plus the row index.
        /// </summary>
        protected void ResultGrid_SelectedIndexChanging(object sender, GridViewSelectEventArgs e)
        {
            this.ResultGrid.SelectedIndex = e.NewSelectedIndex;

            Project project = new Project(this.ResultGrid.DataKeys[e.NewSelectedIndex][0].ToString());

            // The project's contact is kept in Session for use beyond this control, then listeners
            // get Source and the project id.
            Session["reportSelectedCompany"] = project.ContactID;

            ProjectSelected(Source, this.ResultGrid.DataKeys[e.NewSelectedIndex][0].ToString());
        }

        protected void ResultGrid_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                Literal lit = (Literal)e.Row.FindControl("StatusLiteral");

                DataRowView data = (DataRowView)e.Row.DataItem;

                // The status text comes from a label key built from the state id; for example, id
                // 3 gives "ProjectStatus3Label".
                lit.Text = CULabelling.getString("ProjectStatus" + data["project_state_type_id"].ToString() + "Label");

                // Clicking anywhere in the row posts back Select$ with the row index, which the
                // grid turns into ResultGrid_SelectedIndexChanging.
                e.Row.Attributes.Add("onclick", this.Page.ClientScript.GetPostBackClientHyperlink(this.ResultGrid, "Select$" + e.Row.RowIndex));
                e.Row.Attributes.Add("onmouseover", "setclass(this, 'hover')");
                e.Row.Attributes.Add("onmouseout", "removeclass(this, ' hover')");
            }

            if (e.Row.RowType == DataControlRowType.Pager)
            {
                ImageButton Back = (ImageButton)e.Row.FindControl("BackButton");
                ImageButton Next = (ImageButton)e.Row.FindControl("NextButton");

                Back.AlternateText = CULabelling.getString("PreviousPageButton");
                Next.AlternateText = CULabelling.getString("NextPageButton");

                // On the last page Next is disabled and shown with the light icon; Back gets the
                // same treatment on the first page.
                if (this.ResultGrid.PageIndex == this.ResultGrid.PageCount - 1)
                {
                    Next.ImageUrl = "~/tool/img/leistungserfassung/cu_icon_next_12px_hellblau.gif";
                    Next.Enabled = false;
                }
                else
                {
                    Next.ImageUrl = "~/tool/img/leistungserfassung/cu_icon_next_12px_blau.gif";
                    Next.Enabled = true;
                }

                if (this.ResultGrid.PageIndex == 0)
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

        protected void ResultGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
        {
            this.ResultGrid.PageIndex = e.NewPageIndex;
            Search();
        }

        /// <summary>
        /// Fills the pager repeater with page indexes 0 to PageCount−1. For example, 3 pages give
        /// 0, 1 and 2, which Pager_DataBound turns into links "1", "2" and "3".
        /// </summary>
        protected void ResultGrid_DataBound(object sender, EventArgs e)
        {
            // Get the pager row.
            GridViewRow pagerRow = ResultGrid.BottomPagerRow;

            // Check if the pager row is not null.
            if (pagerRow != null)
            {
                List<int> cells = new List<int>();

                for (int i = 0; i < ResultGrid.PageCount; i++)
                {
                    cells.Add(i);
                }

                Repeater rp = (Repeater)pagerRow.FindControl("LinkRepeater");
                rp.DataSource = cells;
                rp.DataBind();
            }
        }

        /// <summary>
        /// CommandArgument holds the zero-based page index set in Pager_DataBound.
        /// </summary>
        protected void lb_Click(object sender, EventArgs e)
        {
            LinkButton link = (LinkButton)sender;
            this.ResultGrid.PageIndex = int.Parse(link.CommandArgument);
            Search();
        }

        /// <summary>
        /// The bounds check keeps PageIndex within 0 to PageCount−1, and each move reruns Search
        /// because the grid only has rows after a bind.
        /// </summary>
        protected void BackButton_Click(object sender, ImageClickEventArgs e)
        {
            if (this.ResultGrid.PageIndex > 0)
            {
                this.ResultGrid.PageIndex--;
                Search();
            }
        }

        protected void NextButton_Click(object sender, ImageClickEventArgs e)
        {
            if (this.ResultGrid.PageIndex < this.ResultGrid.PageCount - 1)
            {
                this.ResultGrid.PageIndex++;
                Search();
            }
        }

        /// <summary>
        /// Header, footer and separator items are skipped, and the link for the current page gets
        /// the active class.
        /// </summary>
        protected void Pager_DataBound(object sender, RepeaterItemEventArgs e)
        {
            if (e.Item.ItemType == ListItemType.AlternatingItem || e.Item.ItemType == ListItemType.Item)
            {
                string cell = e.Item.DataItem.ToString();
                LinkButton link = (LinkButton)e.Item.FindControl("PageLink");
                link.CommandArgument = cell;
                link.Text = (int.Parse(cell) + 1).ToString();

                if (this.ResultGrid.PageIndex == int.Parse(cell))
                {
                    link.CssClass = "active";
                }
            }
        }
    }
}
