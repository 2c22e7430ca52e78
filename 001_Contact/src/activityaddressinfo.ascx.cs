/*
 * Renders a contact's postal address, phone numbers and web and e-mail links into the address box
 * on the first request. Page_Load picks the UI language, builds the two labelling objects and
 * loads the contact named by the ContactID query value. Labelling then sets the header link, and
 * InitContact builds the text. InitContact first assembles a plain address for a JavaScript
 * clipboard call, then HTML-encodes it and appends phone links for the rendered label. It uses
 * "#n" as a line marker that becomes "<br/>" only at the end.
 */
using System;
using System.Text;
using System.Web;

using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Renmenex.Contact;
using Renmenex.Contact.UI;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;

public class Activity_infocontrols_AddressInfo : System.Web.UI.UserControl
{
    int MaskLanguage;

    Renmenex.Labelling.Labelling CULabelling;
    Renmenex.Contact.Labelling DBLabelling;
    Contact Contact;

    protected HtmlAnchor TitleLink;
    protected HtmlAnchor CopyLink;
    protected System.Web.UI.WebControls.Image CopyImage;
    protected HyperLink EMailHyperLink;
    protected System.Web.UI.WebControls.Image EMailImage;
    protected HyperLink WebHyperLink;
    protected System.Web.UI.WebControls.Image WebImage;
    protected HtmlGenericControl AddressLabel;

	protected void Page_Load(object sender, EventArgs e)
    {
        // The controls are filled only on the first request; on postbacks none of the fields below
        // are set, so no later handler may rely on them.
        if (!IsPostBack) // Page erst beim ersten Aufruf interpretieren
        {
            // Schalte MaskLanguage auf Defaultwert des userControls, wenn keine Session gesetzt ist.		
            MaskLanguage = 0;
            // If the identity lookup throws, the language stays 0.
            try
            {
                MaskLanguage = Identity.UILanguageId;
            }
            catch { } // ignore

            // DBLabelling supplies the phone and fax captions and takes the language as a string;
            // CULabelling supplies the header and clipboard texts.
            DBLabelling = new Renmenex.Contact.Labelling(MaskLanguage.ToString());
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

            Contact = new Contact();
            // The contact must be loaded before Labelling runs, because Labelling reads its
            // ContactID for the header link.
            Contact.Load(Request.QueryString["ContactID"]);
            Labelling();
            InitContact();
           
        }
    }

    private void Labelling()
    {
        TitleLink.InnerText = CULabelling.getString("AddressDataLabel");
        TitleLink.Attributes.Add("href", "../address.aspx?contactid=" + Contact.ContactID);
        CopyImage.AlternateText = CULabelling.getString("ClipBoardCopyLabel");
    }
    
    private void InitContact()
    {
        string ContactAddress;
        // Type "1" is shown by its name parts joined with single spaces, so empty parts leave
        // double spaces; any other type shows only the company name.
        if (Contact.ContactTypeID == "1")
        {
            ContactAddress = Contact.Salutation + " " + Contact.Title + " " + Contact.FirstName + " " + Contact.SurName;
        }
        else
        {
            ContactAddress = Contact.Company;
        }
        if (Contact.Address1 != "") ContactAddress += "#n" + Contact.Address1;
        // Without a postal code the city stands alone with no leading space; with code "8000" and
        // city "Zurich" the line reads "8000 Zurich".
        if (Contact.PostalCode != "")
        {
            ContactAddress = ContactAddress + "#n" + Contact.PostalCode + " " + Contact.City;
        }
        else
        {
            ContactAddress = ContactAddress + "#n" + Contact.City;
        }
        // The clipboard text is taken before HTML encoding and before the phone lines, so it holds
        // only name and address; single quotes are replaced by ";apos;" so they cannot end the
        // JavaScript string.
        CopyLink.HRef = "javascript:CopyToClipboard('" + ContactAddress.Replace("'", ";apos;") + "');";
        // From here the string is HTML; HtmlEncode leaves the "#n" markers intact, and the added
        // one puts an empty line between the address and the phone block.
        ContactAddress = HttpUtility.HtmlEncode(ContactAddress) + "#n";
        if (Contact.Phone != "") ContactAddress = ContactAddress + "#n" + DBLabelling.GetString("Phone") + ": <a href=\"callto://" + HttpUtility.HtmlEncode(Contact.Phone) + "\" >" + HttpUtility.HtmlEncode(Contact.Phone) + "</a>";
        if (Contact.PhoneCompany != "") ContactAddress = ContactAddress + "#n" + DBLabelling.GetString("PhoneCompany") + ":  <a href=\"callto://" + HttpUtility.HtmlEncode(Contact.PhoneCompany) + "\" >" + HttpUtility.HtmlEncode(Contact.PhoneCompany) + "</a>";
        if (Contact.Mobile != "") ContactAddress = ContactAddress + "#n" + DBLabelling.GetString("Mobile") + ":  <a href=\"callto://" + HttpUtility.HtmlEncode(Contact.Mobile) + "\" >" + HttpUtility.HtmlEncode(Contact.Mobile) + "</a>";
        if (Contact.Fax != "") ContactAddress = ContactAddress + "#n" + DBLabelling.GetString("Fax") + ": " + HttpUtility.HtmlEncode(Contact.Fax);
        
            
        // The contact ID goes on the first line; the markers become line breaks only after
        // encoding, so the breaks stay real markup.
        AddressLabel.InnerHtml = HttpUtility.HtmlEncode(Contact.ContactID) + "<br/>" + ContactAddress.Replace("#n", "<br/>");  
       
        if (Contact.Web != "")
        {
            WebHyperLink.Visible = true;
            WebImage.AlternateText = Contact.Web;
            WebHyperLink.NavigateUrl = "http://" + Contact.Web;
            WebHyperLink.Target = "_blank";
        }
        if (Contact.Email != "")
        {
            EMailHyperLink.Visible = true;
            EMailImage.AlternateText = Contact.Email;
            EMailHyperLink.NavigateUrl = "mailto:" + Contact.Email;
        }
    }
}
