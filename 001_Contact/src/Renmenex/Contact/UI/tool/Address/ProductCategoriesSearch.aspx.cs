/*
 * Labels the product categories search page. It resolves the UI language as text, keeping "0" if
 * the lookup throws, then sets the page title, heading, tab text and container header from the
 * labelling resources. This class adds no logic beyond these labels.
 */
namespace Renmenex.Contact.UI.tool.Address
{
    using System;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;

    public partial class ProductCategoriesSearch : System.Web.UI.Page
    {
        #region Variables
        protected string MaskLanguage;
        protected Renmenex.Labelling.Labelling CULabelling;
        #endregion

        #region Page Control
        protected global::System.Web.UI.HtmlControls.HtmlHead Head2;
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected global::System.Web.UI.WebControls.Literal TabLiteral;
        protected global::Renmenex.Contact.UI.tool.Address.controls.ProductCategoriesSearchControl ProductCategoriesSearchControl1;
        protected global::System.Web.UI.HtmlControls.HtmlGenericControl CUContainerInfo;
        #endregion

        protected void Page_Load(object sender, EventArgs e)
        {
            MaskLanguage = "0";
            try
            {
                // Any exception here is swallowed, and Convert.ToInt32 below then turns the kept
                // "0" into language 0.
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
            }
            catch { }

            // label
            CULabelling = new Renmenex.Labelling.Labelling(System.Convert.ToInt32(MaskLanguage));
            this.Page.Title = CULabelling.getString("RenmenexContactLabel");
            TitleLabel.InnerText = CULabelling.getString("SearchLabel");
            TabLiteral.Text = CULabelling.getString("SearchLabel");
            // InnerHtml writes the label without HTML encoding, unlike the InnerText used for the
            // heading.
            CUContainerInfo.InnerHtml = CULabelling.getString("RenmenexContactLabel");
        }
    }
}
