/*
 * Fills the titles of a contact-categories search page with labels in the current user's interface
 * language, and falls back to language id "0" when that language can't be read.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;

using Renmenex.Labelling;
using Renmenex.ContentUpdate;

namespace Renmenex.Contact.UI.tool.Address
{
    public partial class ContactCategoriesSearch : System.Web.UI.Page
    {
        protected String MaskLanguage;
        protected Renmenex.Labelling.Labelling CULabelling;
   
        protected void Page_Load(object sender, EventArgs e)
        {
           
            MaskLanguage = "0";
         
            // If reading the UI language throws, the exception is swallowed and MaskLanguage keeps
            // "0", so the labels below load for that id.
            try
            {
                MaskLanguage = Identity.UILanguageId.ToString();
            }
            catch 
            {
           
            }

            CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));
            this.Page.Title = CULabelling.getString("RenmenexContactLabel");
            // This title is a fixed text and is not looked up through CULabelling, so it doesn't
            // change with the language.
            TitleLabel.InnerText = "Kategorien erstellen (Kontaktkriterien)";
            TabLiteral.Text = CULabelling.getString("SearchLabel");
            CUContainerInfo.InnerHtml = CULabelling.getString("RenmenexContactLabel"); ;
        }
    }
}
