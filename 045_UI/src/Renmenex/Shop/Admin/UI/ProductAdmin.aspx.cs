/*
 * Hosts the product administration screen. It reads the tab number and product id from the query
 * string, builds one localized label source and hands it to the three child editors. It then fills
 * the shared tab bar and shows only the editor that matches the tab. The page's Load runs before
 * its child controls' Load, so the labels and tab data set here are already in place when those
 * controls use them. Without a product id only the article tab is offered, since the other two tab
 * links need the id.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using Renmenex.Shop;
using Renmenex.Shop.Admin.UI;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

namespace Renmenex.Shop.Admin.UI
{
	public class ProductAdmin : System.Web.UI.Page
		{
		protected Renmenex.Labelling.Labelling CULabelling;
		protected string MaskLanguage;

		protected HtmlForm form1;
		protected HtmlGenericControl TitleLabel;
		protected controls_TabBar ProductAdminTabbar;
		protected controls_ArticleAdmin ArticleAdminControl;
		protected controls_ProductPoolAdmin ProductPoolAdminControl;
		protected controls_ScaledPriceAdmin ScaledPriceAdminControl;

		protected void Page_Load(object sender, EventArgs e)
		{
			int selectedTab = 0;
			// A missing tab parameter is null, not empty, so it passes this check and
			// Convert.ToInt32(null) yields 0. A non-numeric value throws FormatException.
			if (Request.QueryString["tab"] != "") {selectedTab = Convert.ToInt32(Request.QueryString["tab"]);}

			MaskLanguage = "0";
			// If the UI language lookup throws, the error is swallowed and language id 0 is used
			// for all labels.
			try
			{
				MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
			}
			catch
			{
			}

			CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));
			
			TitleLabel.InnerText = CULabelling.getString("ProductAdministrationLabel");
			ArticleAdminControl.CULabelling = CULabelling;
			ScaledPriceAdminControl.CULabelling = CULabelling;
			ProductPoolAdminControl.CULabelling = CULabelling;
			
			// A missing prod_id is null rather than empty, so it reaches ProductTabBar as null;
			// that is why ProductTabBar tests for both null and empty.
			if (Request.QueryString["prod_id"] != "")
			{
				ProductTabBar(Request.QueryString["prod_id"],selectedTab);
			}
			else
			{
				ProductTabBar("",selectedTab);
			}

			// Any tab number other than 1 or 2, such as 7, falls back to the article editor just
			// like tab 0.
			switch (selectedTab)
			{
				case 0:
					ArticleAdminControl.Visible = true;
					ProductPoolAdminControl.Visible = false;
					ScaledPriceAdminControl.Visible = false;
					break;
				case 1:
					ArticleAdminControl.Visible = false;
					ProductPoolAdminControl.Visible = false;
					ScaledPriceAdminControl.Visible = true;
					break;
				case 2:
					ArticleAdminControl.Visible = false;
					ProductPoolAdminControl.Visible = true;
					ScaledPriceAdminControl.Visible = false;
					break;
				default:
					ArticleAdminControl.Visible = true;
					ProductPoolAdminControl.Visible = false;
					ScaledPriceAdminControl.Visible = false;
					break;
			}
		}
    private void ProductTabBar(string ProductID, int selectedTab)
    {
      ProductAdminTabbar.SelectedTab = selectedTab;

      // Without a product the bar gets a single article tab that links to the page with no query
      // string. That tab shows as active only when selectedTab is 0.
      if (ProductID == "" || ProductID == null)
      {
        int Count = 1;
        string[] tabcaption = new string[Count];
        string[] tablinks = new string[Count];
        tabcaption[0] = CULabelling.getString("ArticleLabel");
        tablinks[0] = "../ProductAdmin.aspx";

        ProductAdminTabbar.TabCaption = tabcaption;
        ProductAdminTabbar.TabLinks = tablinks;
        ProductAdminTabbar.Visible = true;
      }
      else
      {
        int Count = 3;
        string[] tabcaption = new string[Count];
        string[] tablinks = new string[Count];
        tabcaption[0] = CULabelling.getString("ArticleLabel");
        tabcaption[1] = CULabelling.getString("ScalePriceLabel");
        tabcaption[2] = CULabelling.getString("ProductPoolLabel");
        // The id is URL-encoded once and reused, so each link carries it back. The link indexes 0,
        // 1 and 2 match the editors chosen in Page_Load's switch.
        string encodedProductID = HttpUtility.UrlEncode(ProductID);
        tablinks[0] = "../ProductAdmin.aspx?tab=0&prod_id=" + encodedProductID;
        tablinks[1] = "../ProductAdmin.aspx?tab=1&prod_id=" + encodedProductID;
        tablinks[2] = "../ProductAdmin.aspx?tab=2&prod_id=" + encodedProductID;
        ProductAdminTabbar.TabCaption = tabcaption;
        ProductAdminTabbar.TabLinks = tablinks;
        ProductAdminTabbar.Visible = true;
      }
    }
  }
}
