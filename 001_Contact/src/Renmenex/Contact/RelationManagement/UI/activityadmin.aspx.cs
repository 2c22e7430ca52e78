/*
 * Hosts four administration controls behind a tab bar and shows the one whose number arrives in
 * the Tab query value. Each tab link points back to this page with its own Tab number, so choosing
 * a tab reloads the page. Page_Load sets the captions from the labelling object before it selects
 * the tab.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using Renmenex.Labelling;

namespace Renmenex.Contact.RelationManagement.UI
{
	/// <summary>
	/// Zusammenfassung für ActivityAdmin.
	/// </summary>
	public class ActivityAdmin : System.Web.UI.Page
	{
		#region "Member Variables"
		// UI Elements
		protected Renmenex.Labelling.Labelling CULabelling;
		#endregion

		/// <summary>
		/// Initial tab for the tab bar; Page_Load then sets the selection again, from the query
		/// string or to 0.
		/// </summary>
		private int SelectedTab = 0;
		protected string MaskLanguage;

		#region "Server UI Elements"

		protected System.Web.UI.HtmlControls.HtmlHead Head1;
		protected System.Web.UI.HtmlControls.HtmlForm activitiyAdmin;

		#endregion

		#region "Custom UI Elements"
protected System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;

protected Renmenex.Contact.UI.Address.controls.TabBar TabBar1;

protected Renmenex.Contact.RelationManagement.UI.Controls.ActivitytypeAdmin ActivitytypeAdmin1;

protected Renmenex.Contact.RelationManagement.UI.Controls.ProjecttypeAdmin ProjecttypeAdmin1;

protected Renmenex.Contact.RelationManagement.UI.Controls.OffertstatusAdmin ActivitystatusAdmin1;

protected Renmenex.Contact.RelationManagement.UI.Controls.ExpensesLabelAdmin ExpensesLabelAdmin1;

		#endregion
		
		protected void Page_Load(object sender, System.EventArgs e)
		{
			// Put user code to initialize the page here
			MaskLanguage="0";
			// Reading .Value of a missing MaskLang cookie throws, which is caught, so the labels
			// fall back to language "0".
			try{MaskLanguage = Request.Cookies["MaskLang"].Value;}catch{}
			CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));

			TitleLabel.InnerHtml = CULabelling.getString("ActivityAdminLabel");
			// Both arrays are indexed by tab number, and those numbers must match the case numbers
			// in showTab.
			string[] tabLink = new string[4];
			string[] tabName = new string[4];

			tabLink[0]="../ActivityAdmin.aspx?Tab=0";
			tabLink[1]="../ActivityAdmin.aspx?Tab=1";
			tabLink[2]="../ActivityAdmin.aspx?Tab=2";
			tabLink[3]="../ActivityAdmin.aspx?Tab=3";

			tabName[0] = CULabelling.getString("ActivityTypeTabLabel");
			tabName[1] = CULabelling.getString("ProjectTypeTabLabel");
			tabName[2] = CULabelling.getString("ActivityStatusTabLabel");
			tabName[3] = CULabelling.getString("CostTypeTabLabel");
            
			TabBar1.TabCaption = tabName;
			TabBar1.TabLinks = tabLink;
			TabBar1.SelectedTab = SelectedTab;

			// An absent or empty Tab value selects tab 0; any other value has to convert to an
			// integer.
			if(Request.QueryString["Tab"] != null && Request.QueryString["Tab"] != "")
			{
				TabBar1.SelectedTab = Convert.ToInt32(Request.QueryString["Tab"]);
				showTab(Convert.ToInt32(Request.QueryString["Tab"]));
			}
			else{TabBar1.SelectedTab = 0; showTab(0);}
				
		}

		private void showTab(int tab)
		{
			// Each case makes exactly one of the four controls visible. A number outside 0 to 3
			// matches no case and leaves visibility as the markup set it.
			switch(tab)
			{
				case 0:
					ActivitytypeAdmin1.Visible = true;
					ProjecttypeAdmin1.Visible = false;
					ActivitystatusAdmin1.Visible = false;
					ExpensesLabelAdmin1.Visible = false;
					break;
				case 1:
					ActivitytypeAdmin1.Visible = false;
					ProjecttypeAdmin1.Visible = true;
					ActivitystatusAdmin1.Visible = false;
					ExpensesLabelAdmin1.Visible = false;
					break;
				case 2:
					ActivitytypeAdmin1.Visible = false;
					ProjecttypeAdmin1.Visible = false;
					ActivitystatusAdmin1.Visible = true;
					ExpensesLabelAdmin1.Visible = false;
					break;
				case 3:
					ActivitytypeAdmin1.Visible = false;
					ProjecttypeAdmin1.Visible = false;
					ActivitystatusAdmin1.Visible = false;
					ExpensesLabelAdmin1.Visible = true;
					break;
			}
		}

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: Dieser Aufruf ist für den ASP.NET Web-Formular-Designer erforderlich.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{    

		}
		#endregion

	}
}
