/*
 * A numeric pager built from RowCount, PageSize and a zero-based CurrentPageIndex. It shows
 * GroupSize page numbers at a time, with "..." links that jump to the previous or next group. The
 * properties are plain fields and are not kept between requests, so the host sets them and then
 * calls Refresh, which rebuilds all child controls. A click stores the target index in
 * CurrentPageIndex and raises PageIndexChanged; the host is expected to rebind its data and call
 * Refresh again. Because the link buttons are created dynamically, their clicks reach button_Click
 * only if Refresh recreates them on the postback.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

namespace Renmenex.StatisticUI.Tools.STAT.controls
{
    public class Paging : System.Web.UI.UserControl
    {
        #region Constructor
        public Paging()
        {
        }
        #endregion
        #region Event members
        public event System.EventHandler PageIndexChanged;
        #endregion
        #region Private members
        /// <summary>
        /// The number of page links shown per group.
        /// </summary>
        int mGroupSize = 5;
        int mRowCount ;
        int mPageSize ;
        int mCurrentPageIndex ;
        
        /// <summary>
        /// The text of the leading label, which hosts can localize through PageLabel.
        /// </summary>
        string mPageLabel = "Page";
        #endregion

        #region Getting public properties
        public int RowCount
        {
            get { return mRowCount; }
            set { mRowCount = value; }
        }
        public int PageSize
        {
            get { return mPageSize; }
            set { mPageSize = value; }
        }
        public int GroupSize
        {
            get { return mGroupSize; }
            set { mGroupSize = value; }
        }
        public int CurrentPageIndex
        {
            get { return mCurrentPageIndex; }
            set { mCurrentPageIndex = value; }
        }
        /// <summary>
        /// Gets or sets the string that indicate the page. 
        /// </summary>
        public string PageLabel
        {
            get { return mPageLabel;}
            set { mPageLabel = value;}
        }
        #endregion
        /// <summary>
        /// Builds the page label and the page links.
        /// </summary>
        public void Refresh()
        {
            try
            {
                // Removes the links from any earlier Refresh, so repeated calls do not pile up
                // controls.
                this.Controls.Clear();

                // With zero rows nothing is rendered, and Visible is left as it was.
                if (mRowCount > 0)
                {
                    Label lbl = new Label();
                    lbl.Text = mPageLabel;
                    lbl.CssClass = "label";
                    this.Controls.Add(lbl);

                    int currentIndex = CurrentPageIndex;
                    int groupsize = GroupSize;

                    // For example, 23 rows at 10 per page give ceil(2.3) = 3 pages. A PageSize of
                    // 0 produces Infinity, so Convert throws; the empty catch swallows it and
                    // leaves only the label.
                    int pageCount = System.Convert.ToInt32(Math.Ceiling((double)mRowCount / (double)PageSize));
                    // One page or fewer hides the whole pager, including the label already added.
                    if (pageCount <= 1)
                    {
                        this.Visible = false;
                        return;
                    }
                    else
                        this.Visible = true;

                    // Gives the one-based group that holds the current page. With group size 5:
                    // index 7 gives 8/5 = 1, and the remainder 3 raises it to 2; index 4 gives 5/5
                    // = 1 with no remainder, so it stays 1.
                    int pageGroupNum = (currentIndex + 1) / groupsize;
                    if ((currentIndex + 1) % groupsize > 0)
                        pageGroupNum++;

                    LinkButton btn;
                    Label lblPageNum;

                    int start = currentIndex;
                    // The first index of the group: group 2 of size 5 starts at 5.
                    start = (groupsize) * (pageGroupNum - 1);

                    int end = (pageGroupNum) * groupsize - 1;
                    // The last index of the group, capped at the last page. With 8 pages, group 2
                    // ends at 7 instead of 9, so pages 6 to 8 are shown.
                    if (end > pageCount - 1) end = pageCount - 1;

                    //Create ...  before if needed
                    if (pageGroupNum > 1)
                    {
                        // The leading "..." jumps to start - 1, the last page of the previous
                        // group: index 4 for group 2.
                        btn = new LinkButton();
                        btn.CssClass = "PagerButtonGroup";
                        btn.Text = "...";
                        btn.CommandName = (start - 1).ToString();
                        btn.Click += new EventHandler(button_Click);
                        this.Controls.Add(btn);
                    }

                    //Create links for pages
                    for (int i = start; i <= end; i++)
                    {
                        // The current page is shown as a plain label and is not clickable.
                        if (i == currentIndex)
                        {
                            //current page
                            lblPageNum = new Label();
                            lblPageNum.Text = (i + 1).ToString();
                            this.Controls.Add(lblPageNum);
                        }
                        else
                        {
                            //create new button
                            btn = new LinkButton();
                            btn.CssClass = "PagerLink";
                            // The text is one-based for display, while CommandName holds the
                            // zero-based index that button_Click parses.
                            btn.Text = (i + 1).ToString();
                            btn.CommandName = (i).ToString();
                            btn.Click += new EventHandler(button_Click);
                            this.Controls.Add(btn);
                        }
                    }
                    //Create ... at end if needed
                    if (pageGroupNum * groupsize < pageCount)
                    {
                        // Added only when pages remain beyond this group. It jumps to end + 1, the
                        // first page of the next group.
                        btn = new LinkButton();
                        btn.CssClass = "PagerButtonGroup";
                        btn.Text = "...";
                        btn.CommandName = (end + 1).ToString();
                        btn.Click += new EventHandler(button_Click);
                        this.Controls.Add(btn);
                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Occurs when the user clicks on the page links. Sets the page index and raises PageIndexChanged.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void button_Click(object sender, EventArgs e)
        {
            LinkButton btn = (LinkButton)sender;
            // CommandName always holds a zero-based page index written by Refresh.
            CurrentPageIndex = int.Parse(btn.CommandName);
            // The event is raised only when a handler is attached; this control does not rebuild
            // its links itself.
            if (PageIndexChanged != null)
                PageIndexChanged(this, e);
        }
    }
}
