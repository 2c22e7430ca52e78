/*
 * Lets the user look up a company by one search text, matched against whichever fields are ticked,
 * and shows the hits in a paged grid. The chosen row's contact_id goes to the host through
 * CompanySelected. Search reads the text box, the check boxes and the current view, then rebinds
 * ResultGrid at its current PageIndex, so every paging handler sets PageIndex first and then calls
 * Search. SwitchView toggles between a simple view and an extended view that adds the address and
 * PLZ fields and columns; only the extended view lets those two boxes take part in the search.
 * Setting InitialValue returns to the simple view on page 0 and searches at once.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Data;
using System.Web.UI.WebControls;
using Renmenex.Reporting;
using Renmenex.Labelling;
using Renmenex.ContentUpdate;

#endregion

namespace Renmenex.Reporting.UI.tool.Reporting.controls
{
    public partial class CompanySearch : System.Web.UI.UserControl
    {
        /// <summary>
        /// The modes of SearchProjectFormResult.SetSearchMode: after a project search the search fields are hidden (2).
        /// </summary>
        public static class SearchMode
        {
            /// <summary>
            /// SetSearchMode compares its argument only with 1, so this 2, like any value other
            /// than 1, takes its second branch, which sets the searchExtended class and
            /// CommandArgument "0".
            /// </summary>
            public const int OnlyProjectSearch = 2;
        }

        /// <summary>
        /// Builds the labelling object on every request, postbacks included, because the click,
        /// paging and row-binding handlers read CULabelling; the texts themselves are written only
        /// on the first load and kept over postbacks by view state.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            // Any exception while reading the UI language is swallowed, leaving MaskLanguage at 0,
            // its default on this new control instance, and the labelling is then built for that
            // value.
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

        #region Properties

        public string Source
        {
            // The getter calls ToString on the view-state entry, so Source must be set by the host
            // before Close or a row selection reads it.
            get { return ViewState["source"].ToString(); }
            set { ViewState.Add("source", value);
            }
        }
        public string InitialValue
        {
            get { return ViewState["init"].ToString(); }
            // Stores the text, fills the search box, goes back to the simple view on page 0 with
            // only KundeBox ticked, and searches at once; ResetFields runs first so the search
            // uses those reset criteria and not the user's earlier ticks or page.
            set { ViewState.Add("init", value);

            SearchBox.Text = value;
            ResetFields();

            Search();

            }
        }

        #endregion

        /// <summary>
        /// Restores the starting state: only KundeBox ticked, the simple view forced without
        /// raising SimpleSearch, and the first page. It does not search by itself.
        /// </summary>
        private void ResetFields()
        {
            this.KundeBox.Checked = true;
            this.ZusatzBox.Checked = this.AdresseBox.Checked = this.PLZBox.Checked = this.OrtBox.Checked = false;

            this.SwitchView(false, true);

            this.ResultGrid.PageIndex = 0;
        }

        /// <summary>
        /// Writes the localised texts. The header order here (0 name, 1 address, 2 PLZ, 3 city) is
        /// what SwitchView relies on when it shows or hides columns 1 and 2.
        /// </summary>
        private void Labelling()
        {
            CloseButton.Text = CULabelling.getString("CancelButton");
            erweiterteSucheButton.Text = this.CULabelling.getString("erweitertesuchebutton");
            title.InnerText = CULabelling.getString("KundeSuchenLabel");
            KundeLabel.Text = CULabelling.getString("KundeLabel");
            OrtLabel.Text = CULabelling.getString("CityLabel");
            PLZLabel.Text = CULabelling.getString("PLZLabel");
            AdresseLabel.Text = CULabelling.getString("AddressLabel");
            ZusatzLabel.Text = CULabelling.getString("AppendixLabel");
            this.ResultGrid.Columns[0].HeaderText = CULabelling.getString("Firma+Zusatzlabel");
            this.ResultGrid.Columns[1].HeaderText = CULabelling.getString("AddressLabel");
            this.ResultGrid.Columns[2].HeaderText = CULabelling.getString("PLZLabel");
            this.ResultGrid.Columns[3].HeaderText = CULabelling.getString("CityLabel");
            this.SearchImage.AlternateText = CULabelling.getString("SearchLabel");
            this.SearchWatermark.WatermarkText = CULabelling.getString("SearchTextLabel");
        }

        protected void CloseButton_Click(object sender, EventArgs e)
        {
            // Raises Close with the Source view-state value as first argument and null as second.
            this.closeEvent(this.Source, null);
        }

        protected void SearchImage_Click(object sender, ImageClickEventArgs e)
        {
            this.Search();
        }

        /// <summary>
        /// Rebinds ResultGrid from company.Search using the current check boxes, view and
        /// PageIndex; an empty search text only clears the grid and leaves NoResultMessage as it
        /// was.
        /// </summary>
        private void Search()
        {
            DataSet results;
            if (SearchBox.Text.Length > 0)
            {
                string kundenname = "";
                string zusatz = "";
                string ort = "";
                string plz = "";
                string adresse = "";
                // Each ticked criterion gets the full search text with every single quote doubled,
                // and an unticked one stays empty. Example: text O'Neil with KundeBox and OrtBox
                // ticked in the simple view gives kundenname and ort O''Neil and the other three
                // empty.
                if (KundeBox.Checked == true)
                {
                    kundenname = SearchBox.Text.Replace("'", "''");

                }
                if (ZusatzBox.Checked == true)
                {
                    zusatz = SearchBox.Text.Replace("'", "''");

                }
                if (OrtBox.Checked == true)
                {
                    ort = SearchBox.Text.Replace("'", "''");

                }
                // Address and PLZ also need their list items visible, so in the simple view they
                // are ignored even when their boxes are still ticked from the extended view.
                if (AdresseBox.Checked == true && AdressLI.Visible == true)
                {
                    adresse = SearchBox.Text.Replace("'", "''");

                }
                if (PLZBox.Checked == true && PLZLI.Visible == true)
                {
                    plz = SearchBox.Text.Replace("'", "''");

                }
                results = company.Search(kundenname, zusatz, ort, plz, adresse);
                // contact_id is set as the data key before binding so
                // ResultGrid_SelectedIndexChanging can read the chosen company's id from DataKeys.
                this.ResultGrid.DataKeyNames = new string[] { "contact_id" };
                this.ResultGrid.DataSource = results;
                this.ResultGrid.DataBind();
                // Reads the first table of the returned DataSet; zero rows show the localised
                // no-result text, and any hit clears an earlier message.
                if (results.Tables[0].Rows.Count > 0)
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
                // With no text the grid is bound to nothing, which empties its rows.
                this.ResultGrid.DataSource = null;
                this.ResultGrid.DataBind();
            }
        }

        protected void erweiterteSucheButton_Click(object sender, EventArgs e)
        {
            // The click toggles the view and raises DetailSearch or SimpleSearch according to the
            // view it ends in.
            this.SwitchView(true, false);
        }

        /// <summary>
        /// Toggles on AdressLI visibility unless toSimple forces the simple view. Example: from the
        /// simple view a button click (true, false) opens the extended view, reruns Search and
        /// raises DetailSearch; clicked again it returns to simple and raises SimpleSearch;
        /// ResetFields (false, true) always lands in simple and raises nothing.
        /// </summary>
        private void SwitchView(bool throwevent, bool toSimple)
        {
            if (AdressLI.Visible == true || toSimple == true)
            {
                erweiterteSucheButton.Text = CULabelling.getString("erweitertesuchebutton");

                AdressLI.Visible = false;
                PLZLI.Visible = false;

                // Columns 1 and 2 are address and PLZ, per the headers set in Labelling.
                this.ResultGrid.Columns[1].Visible = false;
                this.ResultGrid.Columns[2].Visible = false;

                this.SearchDiv.Attributes["class"] = "simple";

                if (throwevent == true)
                {
                    this.simplesearchEvent(null, null);
                }
            }
            else
            {
                erweiterteSucheButton.Text = this.CULabelling.getString("einfachesuchelabel");

                AdressLI.Visible = true;
                PLZLI.Visible = true;

                this.ResultGrid.Columns[1].Visible = true;
                this.ResultGrid.Columns[2].Visible = true;

                this.SearchDiv.Attributes["class"] = "extended";

                // Only the extended branch searches again, so the newly shown address and PLZ
                // columns are filled and those two criteria take effect; the simple branch keeps
                // the current rows.
                this.Search();

                if (throwevent == true)
                {
                    this.detailsearchEvent(null, null);
                }
            }
        }

        protected void ResultGrid_SelectedIndexChanging(object sender, GridViewSelectEventArgs e)
        {
            // NewSelectedIndex is the row's position on the current page, which is also its index
            // in DataKeys; the contact_id is kept in Session under reportSelectedCompany and
            // passed with Source in CompanySelected.
            this.ResultGrid.SelectedIndex = e.NewSelectedIndex;
            Session["reportSelectedCompany"] = this.ResultGrid.DataKeys[e.NewSelectedIndex][0].ToString();
            this.companyselectedEvent(this.Source, this.ResultGrid.DataKeys[e.NewSelectedIndex][0].ToString());
        }

        protected void ResultGrid_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                // Makes the whole data row clickable: the client posts back the grid's
                // Select$<rowIndex> command, which the GridView turns into SelectedIndexChanging
                // for that row.
                e.Row.Attributes.Add("onclick", this.Page.ClientScript.GetPostBackClientHyperlink(this.ResultGrid, "Select$" + e.Row.RowIndex));
                e.Row.Attributes.Add("onmouseover", "setclass(this, 'hover')");
                e.Row.Attributes.Add("onmouseout", "removeclass(this, ' hover')");
            }
            // In the pager row Next gets the hellblau image and is disabled on the last page, Back
            // on the first; with one page (PageIndex 0, PageCount 1) both are disabled.
            if (e.Row.RowType == DataControlRowType.Pager)
            {
                ImageButton Back = (ImageButton)e.Row.FindControl("BackButton");
                ImageButton Next = (ImageButton)e.Row.FindControl("NextButton");

                Back.AlternateText = CULabelling.getString("PreviousPageButton");
                Next.AlternateText = CULabelling.getString("NextPageButton");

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

        /// <summary>
        /// PageIndex is set before Search because Search rebinds at whatever page is current.
        /// </summary>
        protected void ResultGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
        {
            this.ResultGrid.PageIndex = e.NewPageIndex;
            this.Search();
        }

        protected void ResultGrid_DataBound(object sender, EventArgs e)
        {
            // Fills the bottom pager's LinkRepeater with zero-based page indexes, e.g. PageCount 3
            // gives 0, 1, 2; Pager_DataBound turns each into a link.
            GridViewRow pagerRow = this.ResultGrid.BottomPagerRow;

            if (pagerRow != null)
            {

                List<int> pages = new List<int>();

                for (int i = 0; i < this.ResultGrid.PageCount; i++)
                {
                    pages.Add(i);
                }
                Repeater rpt = (Repeater)pagerRow.FindControl("LinkRepeater");

                rpt.DataSource = pages;
                rpt.DataBind();

            }
        }

        protected void lb_Click(object sender, EventArgs e)
        {
            LinkButton button = (LinkButton)sender;

            // CommandArgument holds the zero-based index written by Pager_DataBound.
            ResultGrid.PageIndex = int.Parse(button.CommandArgument);

            this.Search();
        }

        protected void BackButton_Click(object sender, ImageClickEventArgs e)
        {
            // These bounds checks keep PageIndex within 0 to PageCount - 1; at either end the
            // click does nothing.
            if (this.ResultGrid.PageIndex > 0)
            {
                this.ResultGrid.PageIndex -= 1;
                this.Search();
            }
        }

        protected void NextButton_Click(object sender, ImageClickEventArgs e)
        {
            if (this.ResultGrid.PageIndex < this.ResultGrid.PageCount - 1)
            {
                this.ResultGrid.PageIndex += 1;
                this.Search();
            }
        }

        /// <summary>
        /// Each item shows its zero-based index plus one as link text and keeps the index itself as
        /// CommandArgument for lb_Click; the current page gets the active class. Example: item 0
        /// while on page 0 reads 1 and is active.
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

                if (ResultGrid.PageIndex == int.Parse(pageNumber))
                {
                    lb.CssClass = "active";
                }
            }
        }

        #region Events

        /// <summary>
        /// Handlers are kept in private delegate fields through explicit add and remove accessors
        /// using Delegate.Combine and Delegate.Remove, so several can attach; the control invokes
        /// these fields directly.
        /// </summary>
        private Delegates.ActionEventHandler closeEvent;
        public event Delegates.ActionEventHandler Close
        {
            add { closeEvent = (Delegates.ActionEventHandler)System.Delegate.Combine(closeEvent, value); }
            remove { closeEvent = (Delegates.ActionEventHandler)System.Delegate.Remove(closeEvent, value); }
        }

        private Delegates.ActionEventHandler detailsearchEvent;
        public event Delegates.ActionEventHandler DetailSearch
        {
            add { detailsearchEvent = (Delegates.ActionEventHandler)System.Delegate.Combine(detailsearchEvent, value); }
            remove { detailsearchEvent = (Delegates.ActionEventHandler)System.Delegate.Remove(detailsearchEvent, value); }
        }

        private Delegates.ActionEventHandler simplesearchEvent;
        public event Delegates.ActionEventHandler SimpleSearch
        {
            add { simplesearchEvent = (Delegates.ActionEventHandler)System.Delegate.Combine(simplesearchEvent, value); }
            remove { simplesearchEvent = (Delegates.ActionEventHandler)System.Delegate.Remove(simplesearchEvent, value); }
        }

        private Delegates.ActionEventHandler companyselectedEvent;
        public event Delegates.ActionEventHandler CompanySelected
        {
            add { companyselectedEvent = (Delegates.ActionEventHandler)System.Delegate.Combine(companyselectedEvent, value); }
            remove { companyselectedEvent = (Delegates.ActionEventHandler)System.Delegate.Remove(companyselectedEvent, value); }
        }

        #endregion

        #region VariableDeclaration

        /// <summary>
        /// Recreated in each Page_Load for MaskLanguage and read by every method that writes
        /// localised text.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        protected int MaskLanguage;

        #endregion
    }
}
