/*
 * Writes one message body as raw HTML for the iframe that MessageOverview shows for HTML mail,
 * taking the message ID from the mid query value.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.MessageHandler.UI.Class;

namespace Renmenex.MessageHandler.UI
{
    public partial class html_message : System.Web.UI.Page
    {
        protected Message message;

        protected void Page_Load(object sender, EventArgs e)
        {
            int id = 0;
            // Without mid the page stays empty; a non-numeric value makes Convert.ToInt32 throw.
            if (Request.QueryString["mid"] != null && Request.QueryString["mid"] != "")
            {
                id = Convert.ToInt32(Request.QueryString["mid"]);

                message = new Message();
                message.ConnString = DBTools.DSN;
                message.ID = id;
                message.Load();

                BodyLiteral.Text = message.Body;
            }
        }
    }
}
