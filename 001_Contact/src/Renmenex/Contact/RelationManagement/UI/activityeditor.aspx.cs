/*
 * Shows a contact's activity area in two tab bars. The first is the address tab bar, with its
 * Activity tab selected; the tabs of the second depend on settings values. TabBarB counts the
 * enabled features to size the caption and link arrays, then fills them in a fixed order and
 * records each feature's slot in a showTab field. Page_Load reads the tb query value and passes it
 * to showTab, which compares it with those fields to choose the visible overview control. showTab
 * also hands the contact and language to the newsletter, competition and survey controls. TabBarB
 * must run before showTab, because the fields hold no slots until it assigns them.
 */
using System;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.Contact;
using Renmenex.ContentUpdate;
using Renmenex.Contact.UI.Address;
using Renmenex.Labelling;
using Renmenex.Utility;
using Renmenex.MultiText;

namespace Renmenex.Contact.RelationManagement.UI
{
	/// <summary>
	/// Zusammenfassung für activityeditor.
	/// </summary>
	public class ActivityEditor : System.Web.UI.Page
	{
		#region "Member Variables"

		//Business Object declaration statements
		protected Renmenex.Contact.Labelling LocRM;
		protected Renmenex.Contact.Categories Cats;
		protected System.Data.DataView dv;
		protected Renmenex.Contact.Contact Contact;
		protected Renmenex.Contact.Contact Company;
		protected DataSet dsOffert;
		protected DataSet DSSettings;
		protected DataSet DSCatTitel;
		protected DataSet DSCatRows;

		protected string CategoryTitel;
		protected string CategoryFooter;
		protected string showCat;
		protected string divheight;

		/// <summary>
		/// Tab slots that showTab compares against. TabBarB sets the slot of each enabled feature
		/// and leaves every other field at 10.
		/// </summary>
		protected int showTabA;
		protected int showTabN;
		protected int showTabW;
		protected int showTabS;
		protected int showTabO;
		protected int showTabP;
		protected int showTabSC;

		// UI Elements
		protected Renmenex.Labelling.Labelling CULabelling;
		#endregion

		#region "Variables"
		//Controller Variable
		private int CompanyID = 0;
		private int ActivityID = 0;
		private int ContactID = 0;
		private int LanguageID = 0;
		private int IndexID = -1;
		#endregion

		#region "Server UI Elements"

		protected System.Web.UI.HtmlControls.HtmlHead Head1;
		protected System.Web.UI.HtmlControls.HtmlForm activities;

		#endregion

		#region "Custom UI Elements"
		protected System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;

		protected Renmenex.Contact.UI.Address.controls.TabBar TabBar1;

		protected Activity_infocontrols_AddressInfo AddressInfo1;

		protected infocontrols_RelationInfo RelationInfo1;

		protected Renmenex.Contact.UI.Address.controls.TabBar TabBar2;

		protected System.Web.UI.HtmlControls.HtmlGenericControl divActivityContent;

		protected ActivityOverview ActivityOverview1;

		protected infocontrols_OffertInfo OffertOverview1;

		protected Activity_infocontrols_ProductInfo ProductOverview1;

		protected Renmenex.Contact.RelationManagement.UI.Controls.NewsletterOverview NewsletterOverview1;

		protected Renmenex.Contact.RelationManagement.UI.Controls.SurveyOverview SurveyOverview1;

		protected Renmenex.Contact.RelationManagement.UI.Controls.CompetitionOverview CompetitionOverview1;

		protected Renmenex.Contact.RelationManagement.UI.Controls.SurveyContactOverview SurveyContactOverview1;

		#endregion

		#region "Event Handling"
		protected void Page_Load(object sender, System.EventArgs e)
		{
			// Labels here come straight from Identity.UILanguageId.
			CULabelling = new Renmenex.Labelling.Labelling(Identity.UILanguageId);
            // Put user code to initialize the page here
			if (Request.QueryString["ContactID"] != null && Request.QueryString["ContactID"] != "")
			{
				// Contact is created only when a ContactID is given; showTab checks the same query
				// value before it reads Contact.ContactID.
				ContactID = Convert.ToInt32(Request.QueryString["ContactID"]);
                if (Request.QueryString["CompanyID"] != null)
					CompanyID = Convert.ToInt32(Request.QueryString["CompanyID"]);
                if (Request.QueryString["ActivityID"] != null)
					ActivityID = Convert.ToInt32(Request.QueryString["ActivityID"]);
				Contact = new Renmenex.Contact.Contact(ContactID.ToString());
                // With an m value, the email is set on the contact and Search is called on it.
                if (Request.QueryString["m"] != null)
				{
					string email = Request.QueryString["m"];
					Contact.Email = email;
					Contact.Search();
				}
			}
			// Builds the address tab bar for this contact; the Activity caption marks which of its
			// tabs is current.
			Renmenex.Contact.UI.Address.Address.AddressTabBar(TabBar1, CULabelling, ContactID.ToString());
			TabBar1.SetSelectedTabBasedOnCaption(CULabelling.getString("ActivityLabel"));

            TabBarB(TabBar2, CULabelling, ContactID);
			// tb is the slot number that TabBarB wrote into the links; without it the first slot
			// is shown.
			if (Request.QueryString["tb"] != null && Request.QueryString["tb"] != "")
			{
				TabBar2.SelectedTab = Convert.ToInt32(Request.QueryString["tb"]);
				showTab(Convert.ToInt32(Request.QueryString["tb"]));
			}
			else
			{
				TabBar2.SelectedTab = 0;
				showTab(0);
			}
		}
		#endregion

		
		/// <summary>
		/// TabBar
		/// </summary>
		/// <param name="tabBar"></param>
		/// <param name="cuLabelling"></param>
		/// <param name="contactID"></param>
		private void TabBarB(Renmenex.Contact.UI.Address.controls.TabBar tabBar, Renmenex.Labelling.Labelling cuLabelling,
			int contactID)
		{
			// 10 lies above any slot TabBarB can hand out, since at most seven tabs exist (slots 0
			// to 6). A disabled feature therefore never matches a real slot.
			showTabA  = 10;
			showTabO  = 10;
			showTabN  = 10;
			showTabW  = 10;
			showTabS  = 10;
			showTabP  = 10;
			showTabSC = 10;

			int cntTab  = 0;
			int setTab  = 0;

			string setAct = Renmenex.ContentUpdate.Utility.GetSettingValue("Activity");
			string setNws = Renmenex.ContentUpdate.Utility.GetSettingValue("Newsletter");
			string setCmp = Renmenex.ContentUpdate.Utility.GetSettingValue("Wettbewerb");             
			string setUmf = Renmenex.ContentUpdate.Utility.GetSettingValue("Activity -> Tab-Umfrage");
			string setPrd = Renmenex.ContentUpdate.Utility.GetSettingValue("Products");
			string setUmfC = Renmenex.ContentUpdate.Utility.GetSettingValue("SurveyContact");

			// This first pass only counts tabs, to size the arrays: the activity setting adds two
			// tabs (activity and offer), and every other enabled setting adds one. A setting
			// counts as on unless it is "0" or empty.
			if (setAct != "0"&& setAct != "")
			{
				cntTab += 2;
				showTabA = 0;
				showTabO = 1;
			}
			// The product tab index is set to 2 here, and set again to the slot its caption
			// takes in the filling pass below.
			if (setPrd != "0"&& setPrd != "")
			{
				showTabP = 2;
				cntTab++;
			}
			if (setNws != "0" && setNws != "")
			{
				cntTab++;
			}
			if (setCmp != "0" && setCmp != "")
			{
				cntTab++;
			}                 
			if (setUmf != "0" && setUmf != "")
			{
				cntTab++;
			}
			// SurveyContact has its own rule: it is on only for "1" or for "true" in any letter
			// case.
			if(setUmfC != null && (setUmfC == "1" || setUmfC.ToLower() == "true")) cntTab++;

			int cntTabs = cntTab;
			string[] tabName = new string[cntTabs];
			string[] tabLink = new string[cntTabs];
			TitleLabel.InnerHtml = CULabelling.getString("ActivityLabel");

			// The second pass must test the same conditions in the same order as the first, or a
			// slot would fall outside the arrays. Example: with activity off and products and
			// newsletter on there are two tabs, so products takes slot 0 and newsletter slot 1.
			if (setAct != "0"&& setAct != "")
			{
				tabName[0] = CULabelling.getString("ActivityLabel");
				// Each link carries its slot as tb, which Page_Load passes on to showTab.
				tabLink[0] = "../activity.aspx?ContactID=" + contactID + "&tb=0";
				tabName[1] = CULabelling.getString("OfferLabel");
				tabLink[1] = "../activity.aspx?ContactID=" + contactID + "&tb=1";
				setTab += 2;
			}
			if (setPrd != "" && setPrd != "0")
			{
				showTabP = setTab;
				tabName[setTab] = CULabelling.getString("ProductsLabel");
				tabLink[setTab] = "../activity.aspx?ContactID=" + contactID + "&tb=" + setTab;
				setTab++;
			}

			if (setNws != "0"&& setNws != "")
			{
				showTabN = setTab;
				// The newsletter caption is fixed text, not a labelling key.
				tabName[setTab] = "Newsletter";
				string ins = cuLabelling.getString("ActionLabel");

				tabLink[setTab] = "../activity.aspx?ContactID=" + contactID+ "&tb=" + setTab;
				setTab++;
			}
			if (setCmp != "0" && setCmp != "")
			{
				showTabW = setTab;
				tabName[setTab] = CULabelling.getString("CompetitionLabel");
				tabLink[setTab] = "../activity.aspx?ContactID=" + contactID+ "&tb=" + setTab;
				setTab++;
			}                 
			if (setUmf != "0" && setUmf != "")
			{
				showTabS = setTab;
				tabName[setTab] = CULabelling.getString("SurveyLabel");
				tabLink[setTab] = "../activity.aspx?ContactID=" + contactID+ "&tb=" + setTab;
				setTab++;
			}
			if(setUmfC != null && (setUmfC == "1" || setUmfC.ToLower() == "true")) 
			{
				// The last block leaves setTab as it is, since no tab follows it.
				showTabSC = setTab;
				tabName[setTab] = CULabelling.getString("Surveys");
				tabLink[setTab] = "../activity.aspx?ContactID=" + contactID+ "&tb=" + setTab;
			}
					
			tabBar.TabCaption = tabName;
			tabBar.TabLinks = tabLink;
			tabBar.Visible = true;
		}

		private void showTab(int tab){
			// Everything is hidden first, so only controls whose slot equals tab end up visible.
			ActivityOverview1.Visible = false;
			SurveyOverview1.Visible = false;
			OffertOverview1.Visible = false;
			CompetitionOverview1.Visible = false;
			NewsletterOverview1.Visible = false;
			ProductOverview1.Visible = false;
			SurveyContactOverview1.Visible = false;

			// Activity and offer share the activity setting, so they either hold slots 0 and 1 or
			// both stay at 10.
			ActivityOverview1.Visible = (tab == showTabA );
			OffertOverview1.Visible = (tab == showTabO );
			ProductOverview1.Visible = (tab == showTabP );

			
			if (tab == showTabN)
			{
				NewsletterOverview1.Visible = true;
				// Contact exists only when ContactID was in the query, so the control receives a
				// contact id and language only in that case.
				if(!string.IsNullOrEmpty(Request.QueryString["ContactID"]))
				{
					NewsletterOverview1.cid = Convert.ToInt32( Contact.ContactID);
					NewsletterOverview1.lang = Identity.UILanguageId;
				}
			}
        
			if (tab == showTabW )
			{
				// CompetitionOverview queries only when show is true, so without a ContactID it
				// lists no results.
				CompetitionOverview1.Visible = true;
				if(!string.IsNullOrEmpty(Request.QueryString["ContactID"]))
				{
					CompetitionOverview1.cid = Convert.ToInt32( Contact.ContactID);
					CompetitionOverview1.lang = Identity.UILanguageId;
					CompetitionOverview1.mask = 1;
					CompetitionOverview1.show = true;
				}
			}

			if (tab == showTabS )
			{
				SurveyOverview1.Visible = true;
				if(!string.IsNullOrEmpty(Request.QueryString["ContactID"]))
				{
					SurveyOverview1.cid = Convert.ToInt32( Contact.ContactID);
					SurveyOverview1.lang = Identity.UILanguageId;
					SurveyOverview1.mask = 1;
					SurveyOverview1.show = true;
				}
			}

			if (tab == showTabSC)
				SurveyContactOverview1.Visible=true;



			// A visible survey control hides the other five overviews, so survey controls are
			// never shown beside them.
			if(SurveyOverview1.Visible || SurveyContactOverview1.Visible)
			{
				ActivityOverview1.Visible = false;
				OffertOverview1.Visible = false;
				CompetitionOverview1.Visible = false;
				NewsletterOverview1.Visible = false;
				ProductOverview1.Visible = false;
			}
		}
	}
}
