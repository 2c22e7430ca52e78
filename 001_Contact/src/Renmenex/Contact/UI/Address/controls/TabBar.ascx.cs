/*
 * Builds a one-row tab strip during Page_Load from TabCaption, TabLinks and SelectedTab, so the
 * host must set these before the control loads. The row gets a spacer cell at each end and one
 * hyperlink cell per caption, styled "activetab" or "passivetab". Page_PreRender copies TabLinks
 * onto the links again, so URLs changed after Load still appear. GetIndexOfCaption and
 * SetSelectedTabBasedOnCaption select a tab by its caption text.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Renmenex.Contact.UI.Address.controls
{
    public partial class TabBar : System.Web.UI.UserControl
    {
        public string[] TabCaption;
        public string[] TabLinks;
        /// <summary>
        /// Defaults to 0, so the first tab is active unless set. An index outside the captions
        /// leaves every tab passive.
        /// </summary>
        public int SelectedTab;

        protected void Page_Load(object sender, System.EventArgs e)
        {           
            if (TabCaption != null)
            {
                TableCell addcell;

                // The leading spacer is fixed at 15 pixels, while the trailing spacer has no
                // width.
                addcell = new TableCell();
                addcell.CssClass = "emptytab";
                addcell.Text = "&nbsp;";
                addcell.Width = Unit.Pixel(15);
                TabBarTable.Rows[0].Cells.Add(addcell);
                
                TableCell tabCell;
                for (int i = 0; i < TabCaption.Length; i++)
                {
                    tabCell = new TableCell();
                    HyperLink link = new HyperLink();
                    link.ID = "tabLink" + i;
                    // When TabLinks has fewer entries than TabCaption, the remaining tabs get no
                    // URL here.
                    if (TabLinks != null && i < TabLinks.Length)
                    {
                        link.NavigateUrl = TabLinks[i];
                    }
                    link.Text = TabCaption[i];
                    tabCell.Controls.Add(link);
                    if (SelectedTab == i)
                    {
                        tabCell.CssClass = "activetab";
                    }
                    else
                    {
                        tabCell.CssClass = "passivetab";
                    }
                    TabBarTable.Rows[0].Cells.Add(tabCell);
                }
                addcell = new TableCell();
                addcell.CssClass = "emptytab";
                addcell.Text = "&nbsp;";
                TabBarTable.Rows[0].Cells.Add(addcell);
            }
        }

        protected void Page_PreRender(object sender, System.EventArgs e)
        {
            if (TabLinks == null)
                return;

            for (int i = 0; i < TabLinks.Length; i++)
            {
                // Links are found by the "tabLink" + i IDs given in Page_Load.
                HyperLink tabLink = (HyperLink)TabBarTable.Rows[0].FindControl("tabLink" + i);
                tabLink.NavigateUrl = TabLinks[i];
            }
        }

        #region Web Form Designer generated code
        protected override void OnInit(EventArgs e)
        {
            //
            // CODEGEN: This call is required by the ASP.NET Web Form Designer.
            //
            InitializeComponent();
            base.OnInit(e);
        }
        
        /// <summary>
        ///		Required method for Designer support - do not modify
        ///		the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        { 
        }
        #endregion

        #region Properties
        public string ActiveLink
        {
            get
            {
                // A negative SelectedTab falls back to the first link.
                if (SelectedTab >= 0)
                {
                    return TabLinks[SelectedTab];
                }
                else
                {
                    return TabLinks[0];
                }
            }
        }
        #endregion

        public int GetIndexOfCaption(string caption)
        {
            // Returns the index of the first matching caption. An unknown caption returns 0, the
            // same as the first tab, so with captions "A" and "B", "C" selects "A".
            int i = 0;

            foreach (string c in TabCaption)
            {
                if (c == caption)
                {
                    return i;
                }
                i++;
            }
            return 0;
        }


        public void SetSelectedTabBasedOnCaption(string caption)
        {
            SelectedTab = GetIndexOfCaption(caption);
        }

    }
}
