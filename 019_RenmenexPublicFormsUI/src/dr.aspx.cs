/*
 * Records a click on a link from a delivered message and redirects to the target in the "tg"
 * parameter. A positive "ndc" value records the click against that notification delivery.
 * Otherwise the click is recorded from the "nd", "oi" and "ci" values when the contact loads, and
 * the intro text is set in the contact's language. Clicks are recorded only on the first request,
 * not on postbacks.
 */
namespace Renmenex.PublicForms.UI
{
    using System;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;

    public class ClickRedirectPage : System.Web.UI.Page
    {
        protected Renmenex.Contact.Contact Contact;
        protected Renmenex.ContentUpdate.Language CULanguage;
        protected Renmenex.ContentUpdate.Field CULabelling;
        protected string RedirectURL;
        protected string ObjectID;
        protected string NDID;
        protected string NotificationDeliveryContactId;
        protected string ContactID;
        protected System.Web.UI.HtmlControls.HtmlHead head;
        protected System.Web.UI.HtmlControls.HtmlForm form1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl TitleH1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl IntroH2;
        protected System.Web.UI.WebControls.HyperLink ForwardHyperLink;
        protected System.Web.UI.HtmlControls.HtmlGenericControl FooterDiv;

        protected string Language = "";

        private Utility Utility = new Utility();

        protected void Page_Load(object sender, EventArgs e)
        {
            // Each "|" in the target becomes "&", since an unescaped "&" would end the "tg" value:
            // tg=page.aspx?a=1|b=2 yields page.aspx?a=1&b=2. Without "tg" the target is er.aspx.
            RedirectURL = Utility.GetQueryString("tg", "er.aspx").Replace("|", "&");

            // If we have no new NotificationDelivery ID, we make it the old way.
            NotificationDeliveryContactId = Utility.GetQueryString("ndc", "");
            int notificationDeliveryId = 0;

            // A non-numeric, zero or negative "ndc" falls through to the per-contact path.
            if (Int32.TryParse(NotificationDeliveryContactId, out notificationDeliveryId) && notificationDeliveryId > 0)
            {
                if (!Page.IsPostBack)
                    Utility.SaveNotificationDeliveryClick(notificationDeliveryId, 0, false);
            }
            else
            {
                Contact = new Renmenex.Contact.Contact();
                CULanguage = new Renmenex.ContentUpdate.Language();
                CULabelling = new Renmenex.ContentUpdate.Field();

                //init
                NDID = Utility.GetQueryString("nd", "");
                ObjectID = Utility.GetQueryString("oi", "");
                ContactID = Utility.GetQueryString("ci", "");

                //real
                if (ContactID != "")
                {
                    // Any exception here is swallowed, so a failing load leaves Language at its
                    // initial empty value and the redirect still happens.
                    try
                    {
                        Contact.Load(ContactID);
                        Language = Contact.LanguageID;

                        if (!Page.IsPostBack) Utility.SaveDeliveryClick(NDID, ObjectID, ContactID, "12", RedirectURL);
                    }
                    catch { } // not valid kontaktid
                }

                CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Language)); 
                CULabelling.LoadByName("click_target");
                IntroH2.InnerHtml = CULabelling.Fields["IntroLabel"].Value;
            }

            // The link is set before the cleanup below, so it shows the uncleaned URL.
            ForwardHyperLink.Text = RedirectURL;
            ForwardHyperLink.NavigateUrl = RedirectURL;

            // Every occurrence of this literal and every space is removed from the target before
            // redirecting.
            RedirectURL = RedirectURL.Replace("-ellelia.ex", "");
            RedirectURL = RedirectURL.Replace(" ", "");
            Response.Redirect(RedirectURL);
        }
    }
}
