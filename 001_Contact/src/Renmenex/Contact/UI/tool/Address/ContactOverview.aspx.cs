/*
 * Shows a contact's overview page, reached through a hash in the query string, with the form's
 * header, description and logo, a language switcher, the contact's categories and the newsletter
 * overview. Page_Load first settles the language from the "Lang" query value, then derives formId
 * from the hash. Only after that does it call LoadLanguages and LoadContact, which both read these
 * fields, so that order must be kept. If a hash is given but matches no contact, the user is
 * redirected to the login page; with no hash at all, the overview section is hidden.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

using System.Data;

using System.Data.SqlClient;
using System.Xml.XPath;
using System.Xml.Xsl;
using System.Xml.Schema;

using Renmenex.ContentUpdate;
using Renmenex.Contact;
using System.Xml.Serialization;
using Renmenex.Labelling;


namespace Renmenex.Contact.UI.tool.Address
{
    public partial class ContactOverview : System.Web.UI.Page
    {   
        /// <summary>
        /// Numeric language id used for the labels and the form object; langId holds the same value
        /// as a string and is compared against the language rows.
        /// </summary>
        protected Int32 MaskLanguage;
        protected Renmenex.Labelling.Labelling CULabelling;

        protected string formId;
        protected string langId;
        protected void Page_Load(object sender, EventArgs e)
        {
            langId = Request.QueryString["Lang"];

            // ASP.NET query-string keys are case-insensitive, so the "lang" parameter in the links
            // built by LoadLanguages is read here as "Lang".
            if (!int.TryParse(langId, out MaskLanguage))
            {
                MaskLanguage = ContentUpdate.UtilCommon.GetDefaultLanguage();
                // langId is rewritten so that the active-language marking in LoadLanguages still
                // matches the fallback language.
                langId = MaskLanguage.ToString();
               
            }
           
            string hash = Request.QueryString["hash"];
            // formId is only set when a hash is present; otherwise it stays null and LoadContact
            // looks up "public_access_" with nothing appended.
            if (!string.IsNullOrEmpty(hash))
            {
                Contact c = new Contact();
                formId = c.GetFormIdByHash(hash).ToString();
            }
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

            this.Labelling();
            
            // Load Languages
            LoadLanguages();

            // LoadContact needs formId and MaskLanguage, so it has to run after both are assigned
            // above.
            Contact contact = this.LoadContact();

            // contact is null only when no hash was given, because a hash with no match redirects
            // inside LoadContact.
            if (contact != null && !string.IsNullOrEmpty(contact.ContactID))
            {
                divCategories.Disabled = true;
                this.ucContactCategories.ContactID = contact.ContactID;
                this.ucContactCategories.ObjID = formId;
                this.ucContactCategories.Admin = false;
                this.ucContactCategories.IsPublic = true;

                // ContactID is a string here and is parsed to an int for the newsletter control.
                this.NewsletterOverview1.cid = int.Parse(contact.ContactID);
                this.NewsletterOverview1.IsPublic = true;

            }
            else
            {
                divContactOverview.Visible = false;
            }
        }


        private void Labelling()
        {
        }

        private void LoadLanguages()
        {
            string sql = "select language_id, name from language where active = 1";

            DataSet ds = DB.GetDataset(sql);
            // The switcher is only filled when there is more than one active language; with a
            // single language its visibility is not changed here.
            if (ds.Tables.Count > 0 && ds.Tables[0].Rows.Count>1 )
            {
                this.divLanguageContainer.Visible = true ;
                string html = "";
                // The hash is URL-encoded for the query string and then attribute-encoded, because
                // it is placed inside a single-quoted href.
                string hash = HttpUtility.HtmlAttributeEncode(HttpUtility.UrlEncode(Request.QueryString["hash"] ?? string.Empty));
                foreach (DataRow row in ds.Tables[0].Rows)
                {
                    string style = "";
                    if (row["language_id"].ToString() == langId) style = "class='active'";
                    // For language id 2 named English this appends "&nbsp;<a
                    // href='ContactOverview.aspx?hash=…&lang=2' >English</a>&nbsp;|", with
                    // class='active' added for the current language.
                    html += string.Format("&nbsp;<a href='ContactOverview.aspx?hash={2}&lang={0}' {3}>{1}</a>&nbsp;|", row["language_id"], row["name"],hash,style);
                }
                // Drops the trailing "|" left by the last link.
                this.litLanguageList.Text = html.Remove(html.Length - 1);
            }
           
        }

        private Contact LoadContact()
        {
            
            Contact contact = null;
            string hash = Request.QueryString["hash"];
        
            Renmenex.ContentUpdate.Obj formObj = new Renmenex.ContentUpdate.Obj();
            // The header, description and logo come from the object named "public_access_" plus
            // the form id, and are only used if it is a Container.
            formObj.LoadByName("public_access_" + formId);
            formObj.LanguageCode = MaskLanguage;

            // All three elements start hidden and are shown below only when their value is
            // non-empty.
            this.lblHeaderText.Visible = false;
            this.lblHeaderDesciption.Visible = false;
            this.imgLogo.Visible = false;

            if (formObj.ClassId == (int)CUClass.Container)
            {
                // Header
                try
                {
                  // Each field is read in its own try block, so a missing field hides only its own
                  // element.
                  string headerText =   Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(formObj.Fields["header"].Value, true);
                  if (!string.IsNullOrEmpty(headerText))
                  {
                      this.lblHeaderText.Visible = true;
                      this.lblHeaderText.InnerText = headerText;
                  }
                }
                catch
                { }

                // Header Description
                try
                {
                    string description = formObj.Fields["Description"].Value;
                    if (!string.IsNullOrEmpty(description))
                    {
                        this.lblHeaderDesciption.Visible = true;
                        // The description is set as InnerHtml so its markup is kept, while the
                        // header uses InnerText.
                        this.lblHeaderDesciption.InnerHtml = description;
                    }
                }
                catch
                { };

                try
                {
                    // The logo URL is the logo image's TemplatePath followed by its FileName.
                    string imgSrc = ((Renmenex.ContentUpdate.Obj)formObj.Images["logo"]).Properties["TemplatePath"].Value + ((Renmenex.ContentUpdate.Obj)formObj.Images["logo"]).Properties["FileName"].Value;
                    if (!string.IsNullOrEmpty(imgSrc))
                    {
                        this.imgLogo.Visible = true;
                        this.imgLogo.ImageUrl = imgSrc;
                    }
                }
                catch { }
            }
           


            if ( !string.IsNullOrEmpty(hash))
            {
                contact = new Contact();
                string ip = System.Web.HttpContext.Current.Request.UserHostAddress;
                // The client's IP address is passed along with the hash to the search.
                contact.SearchByHashValue(hash, ip);
                if (!string.IsNullOrEmpty(contact.ContactID) )
                {
               
                    contact.LanguageID = MaskLanguage.ToString();
                    this.ctrlOverview.Contact = contact;
                    this.ctrlOverview.FormId = int.Parse(formId);
               
                }
                else
                {
                  
                    // Response.Redirect ends the response here, and the current URL is passed as
                    // ReturnUrl so the user comes back after logging in.
                    Response.Redirect("../login.aspx?ReturnUrl=" + Server.UrlEncode(Request.RawUrl));
                }

            }
          
            return contact;
        }
       
    }
}
