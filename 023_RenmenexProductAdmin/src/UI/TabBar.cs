/*
 * Renders a row of tabs into the first row of TabBarTable: a 15-pixel spacer cell, one hyperlink
 * cell per caption, and a trailing filler cell. The owner must set TabCaption, TabLinks and
 * SelectedTab before this control's Page_Load, because the cells are built there. Page_PreRender
 * copies TabLinks onto the hyperlinks again, so links changed later in the request still take
 * effect. When isCustomizedForProductManagement is set, tab cells can be hidden by configuration.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Renmenex.ProductAdmin;
namespace Renmenex.ProductAdmin.UI
{
	public class TabBar : System.Web.UI.UserControl
	{		
		protected System.Web.UI.WebControls.Table TabBarTable;

		/// <summary>
		/// Decides how many tab cells are built; when it is null, nothing is rendered.
		/// </summary>
		public string[] TabCaption;

		/// <summary>
		/// Matched to captions by index; a caption without a matching link gets a hyperlink with no
		/// URL.
		/// </summary>
		public string[] TabLinks;

		/// <summary>
		/// Index of the caption styled activetab; defaults to 0, so the first tab is active unless
		/// set.
		/// </summary>
		public int SelectedTab;

		public bool isCustomizedForProductManagement = false;

		protected void Page_Load(object sender, System.EventArgs e)
		{
			if (this.TabCaption != null)
			{
				//  Erzeuge Container für die Tabs
				TableCell tc0 = new TableCell();
				tc0.CssClass = "emptytab";
				tc0.Text = "&nbsp;";
				tc0.Width = Unit.Pixel(15);
				TabBarTable.Rows[0].Cells.Add(tc0);
				//  Füge Zellen pro Tab hinzu
				TableCell tc;
				HyperLink hl;
				for (int i = 0; i < this.TabCaption.Length; i++) 
				{
					tc = new TableCell();					
					hl = new HyperLink();
					// The fixed ID lets Page_PreRender find this link again by its index.
					hl.ID = "tabLink" + i.ToString();
					if ((this.TabLinks != null) && (i < this.TabLinks.Length))
						hl.NavigateUrl = this.TabLinks[i];
					hl.Text = this.TabCaption[i];
					tc.Controls.Add(hl);
					if (SelectedTab == i)
						tc.CssClass = "activetab";
					else
						tc.CssClass = "passivetab";
					TabBarTable.Rows[0].Cells.Add(tc);
				}
				//  Hänge einen leeren Tab an
				TableCell tcEmpty = new TableCell();
				tcEmpty.CssClass = "emptytab";
				tcEmpty.Text = "&nbsp;";
				TabBarTable.Rows[0].Cells.Add(tcEmpty);
                                               
				if(isCustomizedForProductManagement)
				{
					customizeTabs();
				}
			}
		}
		protected void Page_PreRender(object sender, System.EventArgs e)
		{
			for (int i = 0; (this.TabLinks != null) && (i < this.TabLinks.Length); i++) 
			{
				//  Hole Zeile aus der Tabelle
				HyperLink hl = (HyperLink)TabBarTable.Rows[0].FindControl("tabLink" + i.ToString()); 
				if (hl != null)
					hl.NavigateUrl = TabLinks[i];
			}
		}
		
		#region Weitere Untertemplates

		protected override void OnInit(EventArgs e)
		{
			//
			// CODEGEN: Dieser Aufruf ist für den ASP.NET Web Form-Designer erforderlich.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		///		Erforderliche Methode für die Designerunterstützung. 
		///		Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{    
		}
		#endregion

		/// <summary>
		/// Returns the link of the selected tab, or the first link when SelectedTab is negative.
		/// </summary>
		public string ActiveLink  
		{
			get 
			{
				if (SelectedTab >= 0)
					return TabLinks[SelectedTab] ;
				else
					return TabLinks[0];
			}	
		}

		// customized for Product Management
		public void customizeTabs()
		{
			// Cell indices are one higher than tab indices because cell 0 is the leading spacer,
			// so Cells[1] holds the first tab. Each check hides one cell when its PROD_Enable_*
			// setting compares equal to false, and the count guards keep it from indexing past the
			// cells that were built.
			if (TabBarTable.Rows[0].Cells.Count > 2)
			{
                if (Product.Utility.GetSettingValue("PROD_Enable_ProducDetails").ToLower()=="false")
				{				
					TabBarTable.Rows[0].Cells[1].Visible = false;
				}
                if (Product.Utility.GetSettingValue("PROD_Enable_Specification").ToLower() == "false")
				{				
					TabBarTable.Rows[0].Cells[2].Visible = false;
				}
                if (Product.Utility.GetSettingValue("PROD_Enable_Accessories").ToLower() == "false")
				{
					if (TabBarTable.Rows[0].Cells.Count > 3)
						TabBarTable.Rows[0].Cells[3].Visible = false;
				}
                if (Product.Utility.GetSettingValue("PROD_Enable_Images").ToLower() == "false")
				{
					if (TabBarTable.Rows[0].Cells.Count > 4)
						TabBarTable.Rows[0].Cells[4].Visible = false;
				}
                if (Product.Utility.GetSettingValue("PROD_Enable_Articles".ToLower()) == "false")
				{
					if (TabBarTable.Rows[0].Cells.Count > 5)
						TabBarTable.Rows[0].Cells[5].Visible = false;
				}
                if (Product.Utility.GetSettingValue("PROD_Enable_Download").ToLower() == "false")
				{
					if (TabBarTable.Rows[0].Cells.Count > 6)
						TabBarTable.Rows[0].Cells[6].Visible = false;
				}
                if (Product.Utility.GetSettingValue("PROD_Enable_Certification").ToLower() == "false")
				{
					if (TabBarTable.Rows[0].Cells.Count > 7)
						TabBarTable.Rows[0].Cells[7].Visible = false;
				}
                if (Product.Utility.GetSettingValue("PROD_Enable_Categories").ToLower() == "false")
				{
					if (TabBarTable.Rows[0].Cells.Count > 8)
						TabBarTable.Rows[0].Cells[8].Visible = false;
				}
                if (Product.Utility.GetSettingValue("PROD_Enable_Articles").ToLower() == "false")
				{
					if (TabBarTable.Rows[0].Cells.Count > 9)
						TabBarTable.Rows[0].Cells[9].Visible = false;
				}
			}

		}
	}
}
