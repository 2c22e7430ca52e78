/*
 * Builds the contact page's title and its tab bar in the user's interface language. Page_Load
 * reads the language id from Identity, keeping "0" if that read throws, and builds a Labelling for
 * it. It sets the title and passes the ContactID query value, or an empty string, to the static
 * AddressTabBar. AddressTabBar fills two parallel lists of captions and links and hands them to
 * the tab bar as arrays. Contact-specific tabs appear only when a contact id is given, while the
 * pending-change tabs depend only on settings.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;


using Microsoft.ApplicationBlocks.Data;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;


namespace Renmenex.Contact.UI.Address
{
    /// <summary>
    /// This control serves as the UI Frame and holds the main address+search controls
    /// </summary>
    public partial class Address : System.Web.UI.Page
    {
        #region fields

        protected string MaskLanguage;
        protected Labelling LocRM;
        protected Renmenex.Labelling.Labelling CULabelling;

        #endregion


        #region control event handling

        protected void Page_Load(object sender, System.EventArgs e)
        {
            // Preset so that when reading Identity.UILanguageId throws, the empty catch leaves "0"
            // and Convert.ToInt32 below still gets a number.
            MaskLanguage = "0";
            try
            {
                MaskLanguage = Identity.UILanguageId.ToString();
            }
            catch { }

            CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));

            TitleLabel.InnerText = CULabelling.getString("ContactLabel");

            // Initialization Tabbar whit our special Tabs
            if (Request.QueryString["ContactID"] != null && Request.QueryString["ContactID"] != "")
            {
                // The raw query value is passed on and appended unchanged to each tab link.
                AddressTabBar(TabBar1, CULabelling, Request.QueryString["ContactID"]);
            }
            else
            {
                AddressTabBar(TabBar1, CULabelling, "");
            }

        }

        // Tabbar initialization
        public static void AddressTabBar(Renmenex.Contact.UI.Address.controls.TabBar tabBar, Renmenex.Labelling.Labelling CULabelling, string contactID)
        {
            // caption and linkCaption are parallel, so index i in both describes one tab; every
            // Add to one must be paired with an Add to the other, though the pair's order may
            // vary, as it does below.
            List<string> caption = new List<string>();
            List<string> linkCaption = new List<string>();

            caption.Add(CULabelling.getString("ContactLabel"));
            // The first tab is always present; with no contact id its link ends in "ContactID=".
            linkCaption.Add("../address.aspx?ContactID=" + contactID);

            // dynamcallly generating tabpage depending on settings CategorieLabel 
            if (!string.IsNullOrEmpty(contactID))
            {
                // A tab is hidden only when its setting is exactly "0"; any other value, null or
                // empty included, shows it.
                string activityTabDisplayIfZero = ContentUpdate.Utility.GetSettingValue("ContactActivityShowTab");
                string infoTabDisplayIfZero = ContentUpdate.Utility.GetSettingValue("ContactInfoShowTab");

                User user = new User();
                // Loads the logged-in user (Identity.ContactId), not the contact being viewed;
                // that user's ExtranetUserAdmin flag decides the secure-area tab.
                user.Load(Identity.ContactId);

                Renmenex.ContentUpdate.Obj infoObjDisplayConditional = new Renmenex.ContentUpdate.Obj();
                infoObjDisplayConditional.LoadByName("ContactInfo");

                caption.Add(CULabelling.getString("CategorieLabel"));
                linkCaption.Add("../ContactCategories.aspx?ContactID=" + contactID);

                if (user.ExtranetUserAdmin)
                {
                    caption.Add(CULabelling.getString("SecureAraLoginPage"));
                    linkCaption.Add("../SecureAreaLoginCuForm.aspx?ContactID=" + contactID);
                }

                if (activityTabDisplayIfZero != "0")
                {
                    caption.Add(CULabelling.getString("ActivityLabel"));
                    linkCaption.Add("../activity.aspx?ContactID=" + contactID);
                }

                // This setting must equal "1", unlike the "0" tests above, so a missing setting
                // hides the tab.
                if (ContentUpdate.Utility.GetSettingValue("ContactProductCategories") == "1")
                {
                    linkCaption.Add("../ContactProductCategories.aspx?ContactID=" + contactID);
                    caption.Add(CULabelling.getString("ProductCategoriesLabel"));
                }

                if (Renmenex.Shop.Configuration.ShowShopOrdersOnContact)
                {
                    // Unlike the other links, this one comes from shop configuration and uses the
                    // query key "ContactId".
                    linkCaption.Add(Renmenex.Shop.Configuration.PathToOrdersPerUser + "?ContactId=" + contactID);
                    caption.Add(CULabelling.getString(Renmenex.Shop.Configuration.ContactShopOrdersLabel));
                }

                // The Info tab needs both a positive Id from the "ContactInfo" lookup and a
                // setting that isn't "0"; that Id is passed on as page_ID.
                if (infoObjDisplayConditional.Id > 0 && infoTabDisplayIfZero != "0")
                {
                    linkCaption.Add("../Info.aspx?ContactID=" + contactID + "&page_ID=" + infoObjDisplayConditional.Id);
                    caption.Add(CULabelling.getString("InfoLabel"));
                }
            }

            // Pending Contact
            if (ContentUpdate.Utility.GetSettingValue("EnablePendingContactChanges") == "1")
            {
                // Pending-change tabs don't depend on a contact id, and their links carry none.
                caption.Add(CULabelling.getString("PendingChangesLabel"));
                linkCaption.Add("../PendingContactChanges.aspx");
            }

            // Pending New Contact
            if (ContentUpdate.Utility.GetSettingValue("EnablePendingNewContacts") == "1")
            {
                caption.Add(CULabelling.getString("PendingNewContactsLabel"));
                linkCaption.Add("../PendingNewContacts.aspx");
            }

            // Pending Contact Deletions
            if (ContentUpdate.Utility.GetSettingValue("DisplayPendingContactMutations") == "1")
            {
                // Falls back to the key text when the label lookup is empty, so the tab never
                // shows a blank caption.
                caption.Add((String.IsNullOrEmpty(CULabelling.getString("PendingContactDeletionsLabel"))) ? "PendingContactDeletionsLabel" : CULabelling.getString("PendingContactDeletionsLabel"));
                linkCaption.Add("../PendingContactDeletions.aspx");
            }
            // Pending Contact Mutations
            if (ContentUpdate.Utility.GetSettingValue("DisplayPendingContactMutations") == "1")
            {
                // These three tabs share the setting "DisplayPendingContactMutations", so they
                // appear or vanish together.
                caption.Add(CULabelling.getString("PendingContactMutationsLabel"));                
                linkCaption.Add("../PendingContactMutations.aspx");
            }


            // Pending Contact Delete Mutations
            if (ContentUpdate.Utility.GetSettingValue("DisplayPendingContactMutations") == "1")
            {
                // The fallback text here drops the "Label" suffix of the key.
                caption.Add((String.IsNullOrEmpty(CULabelling.getString("PendingContactDeleteMutationsLabel"))) ? "PendingContactDeleteMutations" : CULabelling.getString("PendingContactDeleteMutationsLabel"));
                linkCaption.Add("../PendingContactDeleteMutations.aspx");
            }

           

            // The two arrays have equal length because every caption was added with its link.
            tabBar.TabCaption = caption.ToArray();
            tabBar.TabLinks = linkCaption.ToArray();
            tabBar.Visible = true;
            
        }
        #endregion

        #region Web Form Designer generated code
        protected override void OnInit(EventArgs e)
        {
            //
            // CODEGEN: This call is required by the ASP.NET Web Form Designer.
            //
            InitializeComponent();
            base.OnInit(e);
        }

        /// <summary>
        ///		Required method for Designer support - do not modify
        ///		the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {

        }
        #endregion
    }
}
