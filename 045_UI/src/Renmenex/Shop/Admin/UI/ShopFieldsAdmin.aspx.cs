/*
 * Hosts the shop field administration screen. Based on the tab query parameter, it shows one of
 * five child editors: categories, retail codes, manufacturers, tax codes or quantity units. It
 * resolves the UI language, creates one label source and passes it to all five editors before they
 * load. It then fills the shared tab bar and sets the page title. Each tab link keeps the page's
 * obj_id parameter, so switching tabs carries it along.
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
	public class ShopFieldsAdmin : System.Web.UI.Page
	{
		protected Renmenex.Labelling.Labelling CULabelling;
		protected string MaskLanguage;

		protected HtmlForm form1;
		protected HtmlGenericControl TitleLabel;
		protected controls_TabBar ShopAdminTabbar;
		protected controls_CategoriesAdmin CategoriesAdminControl;
		protected global::controls_RetailcodeAdmin RetailAdminControl;
		protected global::controls_TaxcodeAdmin TaxAdminControl;
		protected global::ManufacturerAdmin ManufacturerAdminControl;
		protected global::QuantityUnitAdmin QuantityUnitAdminControl;
		
		protected void Page_Load(object sender, EventArgs e)
		{
			int selectedTab = 0;
			// A missing tab parameter is null, so it passes this check and converts to 0.
			// Non-numeric text throws FormatException.
			if (Request.QueryString["tab"] != "") {selectedTab = Convert.ToInt32(Request.QueryString["tab"]);}
			
			MaskLanguage = "0";
			// A failing language lookup is ignored, and labels fall back to language id 0.
			try
			{
				MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
			}
			catch
			{
			}
			
			CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));
			CategoriesAdminControl.CULabelling = CULabelling;
			RetailAdminControl.CULabelling = CULabelling;
			TaxAdminControl.CULabelling = CULabelling;
			ManufacturerAdminControl.CULabelling = CULabelling;
			QuantityUnitAdminControl.CULabelling = CULabelling;
			ShopAdminTabBar(selectedTab);
			TitleLabel.InnerText = CULabelling.getString("ProductPropertiesLabel");
			

			// Case numbers must match the caption positions in ShopAdminTabBar, so 2 is
			// manufacturers and 3 is tax codes, the reverse of the field order. There is no
			// default branch, so a value such as 5 changes no editor's visibility.
			switch (selectedTab)
			{
				case 0:
					CategoriesAdminControl.Visible = true;
					RetailAdminControl.Visible = false;
					TaxAdminControl.Visible = false;
					ManufacturerAdminControl.Visible = false;
					QuantityUnitAdminControl.Visible = false;
					break;
				case 1:
					CategoriesAdminControl.Visible = false;
					RetailAdminControl.Visible = true;
					TaxAdminControl.Visible = false;
					ManufacturerAdminControl.Visible = false;
					QuantityUnitAdminControl.Visible = false;
					break;
				case 2:
					CategoriesAdminControl.Visible = false;
					RetailAdminControl.Visible = false;
					TaxAdminControl.Visible = false;
					ManufacturerAdminControl.Visible = true;
					QuantityUnitAdminControl.Visible = false;
					break;
				case 3:
					CategoriesAdminControl.Visible = false;
					RetailAdminControl.Visible = false;
					TaxAdminControl.Visible = true;
					ManufacturerAdminControl.Visible = false;
					QuantityUnitAdminControl.Visible = false;
					break;
					case 4:
					CategoriesAdminControl.Visible = false;
					RetailAdminControl.Visible = false;
					TaxAdminControl.Visible = false;
					ManufacturerAdminControl.Visible = false;
					QuantityUnitAdminControl.Visible = true;
					break;
			}
		}
		
private void ShopAdminTabBar(int selectedTab)
		{
			ShopAdminTabbar.SelectedTab = selectedTab;
			// 5 = number of Tabs
			int Count = 5;
			string[] tabcaption = new string[Count];
			string[] tablinks = new string[Count];
			tabcaption[0]= CULabelling.getString("CategoriesLabel");
			tabcaption[1]= CULabelling.getString("RetailCodeLabel");
			tabcaption[2]= CULabelling.getString("ManufacturerLabel");
			tabcaption[3]= CULabelling.getString("MwStLabel");
			tabcaption[4]= CULabelling.getString("QuantityLabel");
			// UrlEncode returns null for a missing obj_id, and null concatenates as empty, so the
			// links then end in obj_id= with no value.
			string objId = HttpUtility.UrlEncode(Request.QueryString["obj_id"]);
			tablinks[0]="../ShopFieldsAdmin.aspx?tab=0&obj_id=" + objId;
			tablinks[1]="../ShopFieldsAdmin.aspx?tab=1&obj_id=" + objId;
			tablinks[2]="../ShopFieldsAdmin.aspx?tab=2&obj_id=" + objId;
			tablinks[3]="../ShopFieldsAdmin.aspx?tab=3&obj_id=" + objId;
			tablinks[4]="../ShopFieldsAdmin.aspx?tab=4&obj_id=" + objId;
			ShopAdminTabbar.TabCaption = tabcaption;
			ShopAdminTabbar.TabLinks = tablinks;
			ShopAdminTabbar.Visible = true;
		}
	}
}
