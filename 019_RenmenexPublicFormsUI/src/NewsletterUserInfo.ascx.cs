/*
 * Renders a contact's newsletter info box: the contact's name and email, plus links to the
 * address, categories, unsubscribe, disclaimer and forward pages. Page_Load resolves the contact
 * from the ci and co query values through a read permission check and picks the label language
 * from the contact's language. Each link is built with the same co, ci and nd parameters. Optional
 * list items are hidden when the delivery id fails its check or when the categories or disclaimer
 * label sets are not switched on.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;

namespace Renmenex.PublicForms.UI
{
    public class NewsletterUserInfo : UserControl
    {
        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();

        protected Renmenex.ContentUpdate.Language CULanguage;
        protected Renmenex.ContentUpdate.Field CULabelling;
        protected Renmenex.Contact.Contact Contact;
        protected string ContactID;
        protected string NewsletterDeliveryID;

        protected HtmlGenericControl Info1Label;
        protected HtmlGenericControl AddressLabel;
        protected HtmlGenericControl Info2Label;
        protected HtmlAnchor AddressLink;
        protected HtmlGenericControl CategoriesLi;
        protected HtmlAnchor CategoriesLink;
        protected HtmlAnchor AbortedLink;
        protected HtmlGenericControl DisclaimerLi;
        protected HtmlAnchor DisclaimerLink;
        protected HtmlGenericControl ForwardLi;
        protected HtmlAnchor ForwardLink;

        protected void Page_Load(object sender, EventArgs e)
        {
            Contact = new Renmenex.Contact.Contact();
            CULanguage = new Renmenex.ContentUpdate.Language();
            CULabelling = new Renmenex.ContentUpdate.Field();

            // The checked id, not the raw ci value, is used for loading and in every link. When
            // absent, ci defaults to "0" and co to "".
            ContactID = UtilityCheck.CheckContactPermission(Utility.GetQueryString("ci", "0"), Utility.GetQueryString("co", ""), Permission.read);
            Contact.Load(ContactID);
            NewsletterDeliveryID = Utility.GetQueryString("nd", "0");
            // An nd value that fails the delivery check hides only the forward item; the other
            // links still carry it.
            if (!UtilityCheck.CheckNewsletterDeliveryID(NewsletterDeliveryID))
            {
                ForwardLi.Visible = false;
            }

            // The contact's LanguageID is mapped through GetActiveLanguage to the code used for
            // the labels.
            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Contact.LanguageID));
            CULabelling.LoadByName("user_info");
            Info1Label.InnerHtml = CULabelling.Fields["Info1Label"].Value;
            Info2Label.InnerHtml = CULabelling.Fields["Info2Label"].Value;
            AddressLink.InnerText = CULabelling.Fields["UserAddress"].Value;
            AddressLink.Title = AddressLink.InnerText;
            // For example, Code "abc", ContactID "5" and nd "7" give
            // "../ua.aspx?co=abc&amp;ci=5&amp;nd=7", with the ampersands already written as
            // entities.
            AddressLink.HRef = "../ua.aspx?co=" + Contact.Code + "&amp;ci=" + ContactID + "&amp;nd=" + NewsletterDeliveryID;
            CategoriesLink.InnerText = CULabelling.Fields["UserCategories"].Value;
            CategoriesLink.Title = CategoriesLink.InnerText;
            CategoriesLink.HRef = "../uc.aspx?co=" + Contact.Code + "&amp;ci=" + ContactID + "&amp;nd=" + NewsletterDeliveryID;
            AbortedLink.InnerText = CULabelling.Fields["UserUnsubscribe"].Value;
            AbortedLink.Title = AbortedLink.InnerText;
            AbortedLink.HRef = "../uu.aspx?co=" + Contact.Code + "&amp;ci=" + ContactID + "&amp;nd=" + NewsletterDeliveryID;
            DisclaimerLink.InnerText = CULabelling.Fields["UserDisclaimer"].Value;
            DisclaimerLink.Title = DisclaimerLink.InnerText;
            DisclaimerLink.HRef = "../ud.aspx?co=" + Contact.Code + "&amp;ci=" + ContactID + "&amp;nd=" + NewsletterDeliveryID;
            ForwardLink.InnerText = CULabelling.Fields["UserForward"].Value;
            ForwardLink.Title = ForwardLink.InnerText;
            ForwardLink.HRef = "../fm.aspx?co=" + Contact.Code + "&amp;ci=" + ContactID + "&amp;nd=" + NewsletterDeliveryID;
            // The names and email are HTML-encoded because InnerHtml renders raw; only the br tag
            // is markup.
            AddressLabel.InnerHtml = HttpUtility.HtmlEncode(Contact.FirstName + " " + Contact.SurName) + "<br />" + HttpUtility.HtmlEncode(Contact.Email);

            // Each later LoadByName replaces the fields read next, and an item stays only when its
            // set's visible field is exactly "1".
            CULabelling.LoadByName("user_categories_A");
            if (CULabelling.Fields["visible"].Value != "1")
            {
                CategoriesLi.Visible = false;
            }

            CULabelling.LoadByName("user_disclaimer_A");
            if (CULabelling.Fields["visible"].Value != "1")
            {
                DisclaimerLi.Visible = false;
            }
        }
    }
}
