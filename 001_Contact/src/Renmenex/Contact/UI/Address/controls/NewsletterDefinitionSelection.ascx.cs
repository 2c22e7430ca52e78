/*
 * Prepares the client-side data for the advanced selection of one newsletter. From the obj_id
 * query value it loads the newsletter object and its selection definition reference. It then
 * writes the current selection data, the label texts and the user's permission into literals as
 * script text.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using Renmenex.ContentUpdate;

namespace Renmenex.Contact.UI.Address.controls
{
    public class NewsletterDefinitionSelection : System.Web.UI.UserControl
    {
        protected Renmenex.Labelling.Labelling CULabelling;
        protected int MaskLanguage;
        /// <summary>
        /// Holds the literal text null when the newsletter has no reference or its property is
        /// empty.
        /// </summary>
        public string definitionID = "null";
        public string newsletterID;
        private int _newsletterID = -1;
        private User currentUser = new User();

        protected Literal ltLabels;
        protected Literal ltPermission;
        protected Literal ltHeader;
        protected Literal ltCurrentData;
        public TextBox criteriaValues;

        protected void Page_Load(object sender, System.EventArgs e)
        {
            try
            {
                // MaskLanguage stays 0 when this throws.
                MaskLanguage = Identity.UILanguageId;
            }
            catch 
            {
            }
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

            // A hidden control skips all loading once its labelling has been created.
            if (!Visible)
                return;

            newsletterID = Request.QueryString["obj_id"];
            Renmenex.ContentUpdate.Obj objNews = new Renmenex.ContentUpdate.Obj();

            ltHeader.Text = CULabelling.getString("AdvancedSelectionLabel");

            // A missing or non-numeric obj_id leaves definitionID at "null" and leaves every
            // literal except the header empty.
            if (Request.QueryString["obj_id"] != null && Int32.TryParse(Request.QueryString["obj_id"], out _newsletterID))
            {
                objNews.Load(Convert.ToInt32(newsletterID));
                definitionID = objNews.Properties["SelectDefReference"].Value;
                if (definitionID == "") definitionID = "null";

                ltCurrentData.Text = NL_SelectionDefinition.loadJson(_newsletterID);
                ltLabels.Text = NL_SelectionDefinition.getJSLabels(_newsletterID, Identity.UILanguageId);
                currentUser.Load(Identity.ContactId);
                // Emits a script statement that assigns the user's AdditionalSelection value, as
                // text, to defPermission.
                ltPermission.Text = "var defPermission = \"" + currentUser.AdditionalSelection.ToString() + "\";";
            }
        }
    }
}
