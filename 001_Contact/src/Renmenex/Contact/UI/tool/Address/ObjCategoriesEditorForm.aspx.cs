/*
 * Labels the category editor page in the user's UI language and points its cancel link back to
 * ObjCategories for the same object.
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

    public partial class ObjCategoriesEditorForm : System.Web.UI.Page
    {
        protected Renmenex.Labelling.Labelling CULabelling;
        protected string MaskLanguage;
        protected global::System.Web.UI.HtmlControls.HtmlHead Head1;
        protected global::System.Web.UI.HtmlControls.HtmlForm form1;
        protected global::System.Web.UI.WebControls.Label lblTitle;
        protected global::Renmenex.Contact.UI.Address.controls.FormCategoriesEditor catcontrol1;
        protected global::System.Web.UI.WebControls.Button btnSave;
        protected global::System.Web.UI.HtmlControls.HtmlAnchor aCancel;
        protected void Page_Load(object sender, EventArgs e)
        {
            // Starts at "0", so the labelling still gets a language when reading UILanguageId
            // throws.
            MaskLanguage = "0";

            try
            {
                MaskLanguage = Identity.UILanguageId.ToString();
            }
            catch { }

            CULabelling = new Renmenex.Labelling.Labelling(System.Convert.ToInt32(MaskLanguage));
            lblTitle.Text = CULabelling.getString("CategoriesEditorFormTitleLabel");
            btnSave.Text = CULabelling.getString("SaveAndReturnButtonLabel");
            aCancel.InnerText = CULabelling.getString("CancelButtonLabel");
            // The obj_id value is URL-encoded, and a missing value becomes an empty string rather
            // than null, so the link then carries an empty obj_id.
            aCancel.HRef = "~/tool/Address/ObjCategories.aspx?obj_id=" + HttpUtility.UrlEncode(Request.QueryString["obj_id"] ?? string.Empty);

        }
    }
}
