/*
 * Sets up the IP-restriction page of the form configuration. Page_Load resolves the UI language,
 * builds the same seven-tab bar as the other form pages with the IP-restriction tab selected, and
 * sets the title. The FormIPRestriction1 control is left to handle the page's content.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Renmenex.Contact.UI.Address
{
    public class FormIPRestriction : System.Web.UI.Page
    {
        protected string MaskLanguage;
        protected Renmenex.Labelling.Labelling CULabelling;
        protected HtmlHead Head1;
        protected HtmlGenericControl TitleLabel;
        protected controls.TabBar TabBar1;
        protected HtmlGenericControl lblFormIPRestrictionTitle;
        protected controls.FormIPRestriction FormIPRestriction1;

        protected void Page_Load(object sender, EventArgs e)
        {
            // The language id stays "0" if reading the identity throws, so Convert.ToInt32 below
            // always gets a numeric string.
            MaskLanguage = "0";
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
            }
            catch
            {
            }


            CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));




            // Each link forwards the obj_id and form query values, and a missing value
            // concatenates as an empty string; the first caption is fixed text rather than a label
            // lookup.
            string[] captions = new string[7];
            string[] title = new string[7];
            captions[0] = "Formular Settings";
            title[0] = "../FormSettings.aspx?obj_id=" + Request.QueryString["obj_id"] + "&form=" + Request.QueryString["form"];
            captions[1] = CULabelling.getString("FormularCategoriesNewsletterLabel");
            title[1] = "../FormCategories.aspx?obj_id=" + Request.QueryString["obj_id"] + "&form=" + Request.QueryString["form"] + "&type=1";
            captions[2] = CULabelling.getString("FormularCategoriesCampaignLabel");
            title[2] = "../FormCategories.aspx?obj_id=" + Request.QueryString["obj_id"] + "&form=" + Request.QueryString["form"] + "&type=2";
            captions[3] = CULabelling.getString("FormularFieldsLabel");
            title[3] = "../FormFields.aspx?obj_id=" + Request.QueryString["obj_id"] + "&form=" + Request.QueryString["form"];
            captions[4] = CULabelling.getString("ChangePositionLabel");
            title[4] = "../ChangePosition.aspx?form=" + Request.QueryString["form"] + "&obj_id=" + Request.QueryString["obj_id"];
            captions[5] = CULabelling.getString("FormularCategoriesMandatoryLabel");
            title[5] = "../FormCategoriesMandatory.aspx?form=" + Request.QueryString["form"] + "&obj_id=" + Request.QueryString["obj_id"];
            captions[6] = CULabelling.getString("FormularIPRestrictionLabel");
            title[6] = "../FormIPRestriction.aspx?form=" + Request.QueryString["form"] + "&obj_id=" + Request.QueryString["obj_id"];

            TabBar1.TabCaption = captions;
            TabBar1.TabLinks = title;
            // Zero-based index 6 selects the FormularIPRestrictionLabel tab at captions[6].
            TabBar1.SelectedTab = 6;

            lblFormIPRestrictionTitle.InnerText = CULabelling.getString("FormularIPRestrictionLabel");

        }


        /// <summary>
        /// InitializeComponent runs before base.OnInit so any handler wired there is attached
        /// before Init; it wires nothing here.
        /// </summary>
        override protected void OnInit(EventArgs e)
        {
            InitializeComponent();
            base.OnInit(e);
        }

        private void InitializeComponent()
        {

        }
    }
}
