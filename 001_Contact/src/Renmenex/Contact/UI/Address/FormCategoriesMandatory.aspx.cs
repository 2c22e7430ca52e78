/*
 * Renders the same seven-tab form navigation as the other form pages, with the
 * mandatory-categories tab (index 5) selected. It sets the page title from the labelling text for
 * that tab. The language id is held as an integer and falls back to 0 when the identity lookup
 * throws. CULabelling is built from that id before any caption is read. Each tab link carries the
 * incoming form and obj_id query values.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

namespace Renmenex.Contact.UI.Address
{
    public partial class FormCategoriesMandatory : System.Web.UI.Page
    {
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// Integer language id, set to 0 in the catch block so the labelling constructor always
        /// receives a value.
        /// </summary>
        protected int MaskLanguage;


        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            }
            catch { MaskLanguage = 0; }

            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);


            // Captions and links are parallel arrays indexed by tab position, and each array needs
            // all seven entries. The link at index 5 points back to this page.
            string[] tablink = new string[7];
            string[] tabcaption = new string[7];
            tabcaption[0] = "Formular Settings";
            tablink[0] = "../FormSettings.aspx?obj_id=" + Request.QueryString["obj_id"] + "&form=" + Request.QueryString["form"];
            tabcaption[1] = CULabelling.getString("FormularCategoriesNewsletterLabel");
            tablink[1] = "../FormCategories.aspx?obj_id=" + Request.QueryString["obj_id"] + "&form=" + Request.QueryString["form"] + "&type=1";
            tabcaption[2] = CULabelling.getString("FormularCategoriesCampaignLabel");
            tablink[2] = "../FormCategories.aspx?obj_id=" + Request.QueryString["obj_id"] + "&form=" + Request.QueryString["form"] + "&type=2";
            tabcaption[3] = CULabelling.getString("FormularFieldsLabel");
            tablink[3] = "../FormFields.aspx?form=" + Request.QueryString["form"] + "&obj_id=" + Request.QueryString["obj_id"];
            tabcaption[4] = CULabelling.getString("ChangePositionLabel");
            tablink[4] = "../ChangePosition.aspx?form=" + Request.QueryString["form"] + "&obj_id=" + Request.QueryString["obj_id"];
            tabcaption[5] = CULabelling.getString("FormularCategoriesMandatoryLabel");
            tablink[5] = "../FormCategoriesMandatory.aspx?form=" + Request.QueryString["form"] + "&obj_id=" + Request.QueryString["obj_id"];
            tabcaption[6] = CULabelling.getString("FormularIPRestrictionLabel");
            tablink[6] = "../FormIPRestriction.aspx?form=" + Request.QueryString["form"] + "&obj_id=" + Request.QueryString["obj_id"];

            TabBar2.TabCaption = tabcaption;
            TabBar2.TabLinks = tablink;

            // Highlights the mandatory-categories tab, whose link at index 5 leads back to this
            // same page.
            TabBar2.SelectedTab = 5;
            TitleLabel.InnerText = CULabelling.getString("FormularCategoriesMandatoryLabel");

        }
    }
}
