/*
 * Fills the shared HelperWysiwyg text slots from the product that the ProductDetails page holds,
 * then renders one editor per text. Save writes the posted texts back onto that same product
 * object and stores it. The page owns the product and its data language; this control only reads
 * and changes them. The slots are filled before each editor is rendered, so the editors get the
 * current texts.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;
using Renmenex.Product;

namespace Renmenex.ProductAdmin
{
    /// <summary>
    /// Sub tab 0 of ProductDetails (controls/pd_ProductDetails.ascx): the product's texts in the data language,
    /// each in a product_wysiwyg10 editor. The editor page takes its text from HelperWysiwyg by the editor name
    /// (wDesc, wTechDesc, wUsage, wAdvantages), and the text comes back in the hidden field of that name.
    /// </summary>
    public class pd_ProductDetails : UserControl, ICooperate
    {
        protected Literal ltDescription;
        protected Literal ltDescriptionEditor;
        protected Literal ltTechnicalDescription;
        protected Literal ltTechnicalDescriptionEditor;
        protected Literal ltUsage;
        protected Literal ltUsageEditor;
        protected Literal ltAdvantages;
        protected Literal ltAdvantagesEditor;

        protected void Page_Load(object sender, EventArgs e)
        {
            // On a postback the Literals keep their text through view state, so the labels and
            // editors are built only on first load. Without this check, stored texts would
            // overwrite the editors on every postback.
            if (!IsPostBack)
            {
                // Labels follow the user's UI language, while the edited texts belong to the
                // page's data language.
                Renmenex.Labelling.Labelling CULabelling = new Renmenex.Labelling.Labelling(Renmenex.ContentUpdate.Identity.UILanguageId);
                ltDescription.Text = CULabelling.getString("PROD_Description");
                ltTechnicalDescription.Text = CULabelling.getString("PROD_TechnicalDescription");
                ltUsage.Text = CULabelling.getString("PROD_Usage");
                ltAdvantages.Text = CULabelling.getString("PROD_Advantages");
                Reload();
            }
        }

        /// <summary>
        /// Empties all four slots so the editors open blank. Reload uses this when the page has no
        /// product. Always returns true.
        /// </summary>
        public bool Clear()
        {
            HelperWysiwyg.ProductDescription = "";
            HelperWysiwyg.ProductTechnicalDescription = "";
            HelperWysiwyg.ProductUsage = "";
            HelperWysiwyg.ProductAdvantages = "";
            return true;
        }

        public bool Save()
        {
            // The cast throws if this control sits on any page other than ProductDetails.
            Model_PROD_base_Product prod = ((ProductDetails)this.Page)._Product;
            if (prod == null)
                return false;
            // A field the form does not send keeps the stored text.
            prod.__description = Request.Form["wDesc"] ?? prod.__description;
            prod.__technicalDescription = Request.Form["wTechDesc"] ?? prod.__technicalDescription;
            prod.__usage = Request.Form["wUsage"] ?? prod.__usage;
            prod.__advantages = Request.Form["wAdvantages"] ?? prod.__advantages;
            // Files the texts under the page's current data language, whichever language they were
            // loaded in.
            prod.__fk_language_id = ((ProductDetails)this.Page)._LanguageID;
            prod.__fk_Contact_Id_Modified = Utility.GetLoginUserID(Request);
            // The control reports success only as far as the product's own _Save does.
            return prod._Save();
        }

        public bool Reload()
        {
            Model_PROD_base_Product prod = ((ProductDetails)this.Page)._Product;
            if (prod == null)
                Clear();
            else
            {
                HelperWysiwyg.ProductDescription = prod.__description;
                HelperWysiwyg.ProductTechnicalDescription = prod.__technicalDescription;
                HelperWysiwyg.ProductUsage = prod.__usage;
                HelperWysiwyg.ProductAdvantages = prod.__advantages;
            }
            // The editors are built in the UI language, not the data language.
            int lang = Renmenex.ContentUpdate.Identity.UILanguageId;
            ltDescriptionEditor.Text = HelperWysiwyg.Wysiwyg10Editor(lang, "wDesc", "");
            ltTechnicalDescriptionEditor.Text = HelperWysiwyg.Wysiwyg10Editor(lang, "wTechDesc", "");
            ltUsageEditor.Text = HelperWysiwyg.Wysiwyg10Editor(lang, "wUsage", "");
            ltAdvantagesEditor.Text = HelperWysiwyg.Wysiwyg10Editor(lang, "wAdvantages", "");
            return true;
        }

        /// <summary>
        /// Nothing is checked, so Save is never blocked by this tab.
        /// </summary>
        public bool IsValidate()
        {
            return true;
        }
    }
}
