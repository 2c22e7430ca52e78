/*
 * Sets up the selection field definition page: it reads the "lang" query value into MaskLanguage
 * (0 when missing or not a number), builds the labelling for the user's UI language, and sets the
 * page title and a single unlinked tab on every load.
 */
using Renmenex.Labelling;
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using Renmenex.Contact.UI.Address.controls;

namespace Renmenex.Contact.UI.Address
{
    public partial class SelectionFieldDefinition : System.Web.UI.Page
    {
        protected Renmenex.Labelling.Labelling CULabelling;
        protected int MaskLanguage;
        protected string DeleteMessage;

        private void SetTabBar()
        {
            TabBar1.TabCaption = new string[] { CULabelling.getString("SelectionBasisLabel") };
            TabBar1.TabLinks = new string[] { "" };
            TabBar1.Visible = true;
         
        }



        private void Labelling()
        {
            this.TitleLabel.InnerText = CULabelling.getString("NewsletterBasisSelectionsLabel");
        }

        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {
                MaskLanguage = Convert.ToInt32(Page.Request.QueryString["lang"]);
            }
            catch
            {
                MaskLanguage = 0;
            }

            int uilanguage;
            try
            {
                uilanguage = ContentUpdate.Identity.UILanguageId;
            }
            catch
            {
                uilanguage = 0;
            }

            this.CULabelling = new Renmenex.Labelling.Labelling(uilanguage);

            Labelling();
            SetTabBar();
           

        }
    }
}
