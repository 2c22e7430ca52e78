/*
 * Loads one of two topic admin user controls into the placeholder on each request. The choice
 * depends on whether the "individualTopicLanguage" setting is "1". The code also resolves the UI
 * language, defaulting to "0" when the identity lookup throws. With that language it fills
 * localized cut/copy, paste and delete-confirm messages into protected fields for the page.
 */
using System;
using System.Web.Security;
using Renmenex.Labelling;
using Renmenex.ContentUpdate;

namespace Renmenex.Contact.UI.Address
{
    public partial class TopicAdmin : System.Web.UI.Page
    {
        protected string individualTopicLanguage;
        protected Renmenex.Labelling.Labelling CULabelling;
        protected string MaskLanguage;
        private string Language;
        protected string CutCopyMessage;
        protected string ConfirmDeleteFormatMessage;
        protected string PasteMessage;
        protected string SafariPasteMessage;

        protected void Page_Load(object sender, EventArgs e)
        {
            individualTopicLanguage = ContentUpdate.Utility.GetSettingValue("individualTopicLanguage");
            MaskLanguage = "0";
            try
            {
                MaskLanguage = ContentUpdate.Identity.UILanguageId.ToString();
            }
            catch
            {
            }

            CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));

            CutCopyMessage = CULabelling.getString("CopyCutMessageLabel");
            PasteMessage = CULabelling.getString("PasteMessageLabel");
            SafariPasteMessage = CULabelling.getString("SafariPasteMessageLabel");

            ConfirmDeleteFormatMessage = CULabelling.getString("ConfirmDeleteFormatMessage");

            // The control is added again on every request, because a dynamically loaded control is
            // not kept across postbacks.
            if (individualTopicLanguage == "1")
            {
                switchContent.Controls.Add(LoadControl("controls/TopicAdminMultiLang.ascx"));
            }
            else
            {
                switchContent.Controls.Add(LoadControl("controls/TopicAdminDefault.ascx"));
            }



        }
    }
}
