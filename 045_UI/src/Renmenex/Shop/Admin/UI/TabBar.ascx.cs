/*
 * Renders a row of tabs into the first row of a table: a 15-pixel spacer cell, one hyperlink cell
 * per caption, then a trailing spacer. Host pages set TabCaption, TabLinks and SelectedTab during
 * their own Load, which runs before this control's Load builds the cells.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.Shop;
using Renmenex.Shop.Admin.UI;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;

namespace Renmenex.Shop.Admin.UI
{
	public class controls_TabBar : System.Web.UI.UserControl
	{
		public string[] TabCaption;
		public string[] TabLinks;
		public int SelectedTab;

		protected Table TabBarTable;
		
		protected void Page_Load(object sender, EventArgs e)
		{

			if (TabCaption !=null)
			{
				TableCell emptytab =new TableCell();
				emptytab.CssClass="emptytab";
				emptytab.Text = "&nbsp;";
				emptytab.Width = Unit.Pixel(15);
				TabBarTable.Rows[0].Cells.Add(emptytab);

				for(int i=0; i<TabCaption.Length; i++)
				{
					TableCell tabc = new TableCell();
					HyperLink tabclink = new HyperLink();
					tabclink.ID = "tabLink" + i;
					// A caption without a matching link still gets a cell, just with no URL. The
					// cell whose index equals SelectedTab gets the activetab class.
					if (TabLinks!=null && i<TabLinks.Length) {tabclink.NavigateUrl = TabLinks[i];}
					tabclink.Text = TabCaption[i];
					tabc.Controls.Add(tabclink);
					if (SelectedTab == i) {tabc.CssClass="activetab";}
					else {tabc.CssClass="passivetab";}
					TabBarTable.Rows[0].Cells.Add(tabc);
				}

        TableCell emptytab2 = new TableCell();
				emptytab2.CssClass="emptytab";
				emptytab2.Text = "&nbsp;";
				TabBarTable.Rows[0].Cells.Add(emptytab2);
				
			}
		}
		
		private void Page_PreRender(object sender, EventArgs e)
		{
			// Links are applied again by their generated tabLink ids. This loop expects TabLinks
			// to be non-null and no longer than the set of cells built in Page_Load.
			for(int i=0; i<TabLinks.Length; i++)
				{
					HyperLink tabclink = (HyperLink)TabBarTable.Rows[0].FindControl("tabLink" + i);
					tabclink.NavigateUrl = TabLinks[i];
					
				}
		}
		public string ActiveLink
		{
			get
			{
				// A negative SelectedTab, such as -1, returns the first link.
				if (SelectedTab >- 1)
				{
					return TabLinks[SelectedTab];
				}
				else
				{
					return TabLinks[0];
				}
			}
		}
	}
}
