/*
 * Outputs the stored text of one topic in one language, chosen by the tid and lang query values,
 * as raw markup in litWysiwyg.
 */
namespace Renmenex.Contact.UI.tool.Address
{
    using System;
    using System.Linq;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Data;

    public partial class TopicAdminWysiwygText : System.Web.UI.Page
    {
        protected System.Web.UI.WebControls.Literal litWysiwyg;

        protected void Page_Load(object sender, EventArgs e)
        {
            string tid = "";
            string lang = "";
            if (Request.QueryString["tid"] != null) tid = Request.QueryString["tid"];
            if (Request.QueryString["lang"] != null) lang = Request.QueryString["lang"];

            litWysiwyg.Text = "";
            int topicId;
            int languageId;
            // Both values must be present and parse as integers; otherwise the literal stays
            // empty. Only the parsed integers are placed into the query text.
            if ("" != tid && "" != lang && int.TryParse(tid, out topicId) && int.TryParse(lang, out languageId))
            {
                string query = "Select text from NL_TOPICS where topics_id = " + topicId + " and fk_language_id = " + languageId;
                DataSet ds = Renmenex.Contact.DB.GetDataset(query);
                // Only the first matching row is used, and no match leaves the literal empty.
                if (0 < ds.Tables[0].Rows.Count) litWysiwyg.Text = ds.Tables[0].Rows[0]["text"].ToString();
            }

        }

    }
}
