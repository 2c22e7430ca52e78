/*
 * Builds the address tab bar for the contact named in the ContactID query string and selects its
 * product-categories tab, using labels in the user's UI language; without ContactID, no tab bar is
 * built.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using Renmenex.Contact;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;

namespace Renmenex.Contact.UI.tool.Address
{
    public partial class ContactProductCategories : System.Web.UI.Page
    {
        protected Renmenex.Labelling.Labelling CULabelling;

        protected void Page_Load(object sender, EventArgs e)
        {
            CULabelling = new Renmenex.Labelling.Labelling(Identity.UILanguageId);

            if (Request.QueryString["ContactID"] != null)
            {
                String Contact = Request.QueryString["ContactID"];
                UI.Address.Address.AddressTabBar(TabBar1, CULabelling, Contact);
                // The tab is selected by its caption, so this label must match the caption that
                // AddressTabBar gives that tab.
                TabBar1.SetSelectedTabBasedOnCaption(CULabelling.getString("ProductCategoriesLabel"));
            }
        }
    }
}
