/*
 * Sets up the page that hosts the FormCategories control. It resolves the UI language, keeping 0
 * if reading it throws, builds the labelling object, labels the save button and hands the same
 * labelling object to the control.
 */
namespace Renmenex.Contact.UI.tool.Address
{
    using System;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using Renmenex.ContentUpdate;
    using System.Data.SqlClient;
    using Renmenex.Contact.UI.Address.controls;
    public partial class ObjCategoriesAdminForm : System.Web.UI.Page
    {
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// Language id kept as text; it starts as "0" and Convert.ToInt32 turns it back into a
        /// number for the labelling.
        /// </summary>
        protected string MaskLanguage;
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::Renmenex.Contact.UI.Address.controls.FormCategories catcontrol1;
        protected global::System.Web.UI.WebControls.Button butSave;
        protected void Page_Load(object sender, EventArgs e)
        {
            MaskLanguage = "0";

            try
            {
                MaskLanguage = Identity.UILanguageId.ToString();
            }
            catch { }

            CULabelling = new Renmenex.Labelling.Labelling(System.Convert.ToInt32(MaskLanguage));
            butSave.Text = CULabelling.getString("SaveButton");
            // The control gets the page's own labelling instance, so it translates with the same
            // language.
            catcontrol1.CULabelling = CULabelling;

        }

    }
}
