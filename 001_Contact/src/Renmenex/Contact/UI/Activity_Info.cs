/*
 * Sets up a contact information page from the request and the user's settings. It copies the
 * ContactID query value into the shared MyCUPage state and picks the label language. It sets the
 * page title. It builds the address tab bar unless the page is in preview. In arrange mode it adds
 * the drag-and-drop script and a stylesheet link.
 */
using System;

using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;
using Renmenex.Contact.UI.Address.controls;
using Renmenex.Contact.UI.Address;

namespace Renmenex.Contact.UI
{
    public class Activity_Info : CUPage
    {
        protected string MaskLanguage;
        protected Renmenex.Labelling.Labelling CULabelling;		//object with the label obtained in the database according to the users language
        protected string ContactID;

        protected HtmlHead Head1;
        protected HtmlLink CssLiteral;
        protected Literal DragAndDrop;
        protected HtmlForm form1;
        protected ScriptManager ScriptManager1;
        protected HtmlGenericControl TitleLabel;
        protected Label lblMsgInfo;
        protected TabBar TabBar1;
        protected CUPlaceholder Left;
        protected CUPlaceholder Right;

        protected void Page_Load(object sender, System.EventArgs e)
        {
            // When ContactID is present and not blank it is stored in the shared MyCUPage.ContactId.
            // Text that is not a number makes Convert.ToInt32 throw.
            if ((Request.QueryString["ContactID"] != null))
            {
                ContactID = Request.QueryString["ContactID"];
                if (ContactID != "")
                {
                    MyCUPage.ContactId = Convert.ToInt32(ContactID);
                }
            }

            // Starts at "0" so that when Identity.UILanguageId throws, the labels below are still
            // built, for language 0.
            MaskLanguage = "0";
            try
            {
                MaskLanguage = Identity.UILanguageId.ToString();
            }
            catch
            {
                //UILanguageId hasn't been defined.
            }

            CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));
            TitleLabel.InnerText = CULabelling.getString("InfoLabel");

            // In preview the tab bar is hidden. Otherwise the tab selected is the one whose
            // caption matches the "InfoLabel" text, the same text the title uses. ContactID is
            // still null here when the query string lacked it.
            if (MyCUPage.Preview)
            {
                TabBar1.Visible = false;
            }
            else
            {
                Address.Address.AddressTabBar(TabBar1, CULabelling, ContactID);
                TabBar1.SetSelectedTabBasedOnCaption(CULabelling.getString("InfoLabel"));
            }

            // Outside arrange mode the link is hidden, so no stylesheet reference is rendered.
            if (MyCUPage.Arrange)
            {
                DragAndDrop.Text = MyCUPage.DragNDropScript;
                CssLiteral.Attributes.Add("href", "../css/library.css");
            }
            else
            {
                CssLiteral.Visible = false;
            }
        }
    }
}
