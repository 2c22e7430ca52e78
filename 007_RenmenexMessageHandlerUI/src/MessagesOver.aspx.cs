/*
 * Sets the host page's title, heading, tab text and info panel from labels in the user's interface
 * language. The message list itself comes from the MessageOverview control, which loads its own
 * labels.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using Microsoft.ApplicationBlocks.Data;
using Renmenex.MessageHandler.UI.Class;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;

namespace Renmenex.MessageHandler.UI
{
    public partial class MessagesOver : System.Web.UI.Page
    {
        protected Renmenex.Labelling.Labelling CULabelling;

        #region Page Load
        protected void Page_Load(object sender, EventArgs e)
        {
            // Language 0 is used when Identity.UILanguageId throws, so the labels still load.
            int LanguageId = 0;
            try
            {
                LanguageId = Identity.UILanguageId;
            }
            catch { }

            CULabelling = new Renmenex.Labelling.Labelling(LanguageId);

            Page.Title = CULabelling.getString("CUEmailAdmin");
            TitleLabel.InnerText = CULabelling.getString("CUEmailAdmin");
            Tab1.InnerText = CULabelling.getString("EmailsLabel");
            ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexContactLabel");
        }
        #endregion
    }
}
