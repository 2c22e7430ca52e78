/*
 * Lets a user pick the media linked to a contact and edit the contact's category assignments.
 * Page_Load reads the ContactID query value; with one, it loads the Contact, sets the captions,
 * and passes the id and an ObjID chosen by contact type to the ContactCategories1 control. On
 * first load it also binds the media grid, whose checkboxes MediaGrid_ItemDataBound ticks from the
 * query result. Save_Click reconciles the ticked boxes with the stored links and may redirect. The
 * static web method SaveCategoryTopicRight stores category-topic rights sent as encoded pairs.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Web.Services;

using Renmenex.ContentUpdate;
using Renmenex.Contact;
using Renmenex.Contact.UI;


namespace Renmenex.Contact.UI.Address
{
	/// <summary>
	/// Summary description for ContactCategories.
	/// </summary>
	public class ContactCategories : System.Web.UI.Page
	{
        protected Labelling LocRM;

		/// <summary>
		/// Loaded in Page_Load on every request that has a ContactID, postbacks included;
		/// Save_Click relies on that.
		/// </summary>
		protected Contact Contact;

		/// <summary>
		/// Media rows bound to MediaGrid; filled only on the first request, where
		/// MediaGrid_ItemDataBound reads them by row index.
		/// </summary>
		protected DataSet DSMedia;
		protected DataSet DSSettings;
        protected string MaskLanguage;
        /// <summary>
        /// True for contact type 1 and false otherwise; the type is only checked on first load.
        /// </summary>
        protected bool show;

        protected Renmenex.Labelling.Labelling CULabelling;
        protected string ContactID;

        protected HtmlHead Head1;
        protected HtmlForm FormCategories;
        protected HtmlGenericControl TitleLabel;
        protected controls.TabBar TabBar1;
        protected global::Activity_infocontrols_AddressInfo AddrInfo;
        protected HtmlGenericControl HeaderItem;
        protected DataGrid MediaGrid;
        protected controls.ContactCategories ContactCategories1;
        protected Button Save;

        protected void Page_Load(object sender, System.EventArgs e)
        {
            MaskLanguage = "0";
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
            }
            catch
            {
            }


            CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));

            // Without a ContactID the id stays "", the category control and Save button are
            // hidden, and the tab bar is still built.
            ContactID = "";
            if (Request.QueryString["ContactID"] != null && Request.QueryString["ContactID"] != "")
            {
                ContactID = Request.QueryString["ContactID"];
                ContactCategories1.ContactID = ContactID;
                Contact = new Contact();
                Contact.Load(ContactID);

                TitleLabel.InnerText = CULabelling.getString("CategorieLabel");
                Save.Text = CULabelling.getString("SaveButton");
                HeaderItem.InnerText = CULabelling.getString("DeliveryLabel");
                // Blanks the header of the checkbox column.
                MediaGrid.Columns[1].HeaderText = "";

                show = true;
                if (!this.Page.IsPostBack)
                {
                    DSMedia = Contact.searchMedia(Contact.ContactID);
                    MediaGrid.DataSource = DSMedia;
                    MediaGrid.DataBind();

                    // Contact type 1 maps the category control to ObjID "2"; every other type maps
                    // to "3".
                    if (Contact.ContactTypeID.ToString() == "1") //Contact
                    {
                        show = true;
                        ContactCategories1.ObjID = "2";
                    }
                    else //Promostellen and Dienststellen
                    {
                        show = false;
                        ContactCategories1.ObjID = "3";
                    }
                }

                // ObjID is set again outside the first-load branch, so postbacks, which skip the
                // block above, still pass it to the control.
                if (Contact.ContactTypeID.ToString() == "1")
                {
                    ContactCategories1.ObjID = "2";
                }
                else //Promostellen and Dienststellen
                {
                    ContactCategories1.ObjID = "3";
                }
            }
            else
            {
                ContactCategories1.Visible = false;
                Save.Visible = false;
            }

            // The tab bar gets ContactID even when it is "", and the selected tab is found by the
            // categories caption text rather than by index.
            Address.AddressTabBar(TabBar1, CULabelling, ContactID);
            TabBar1.SetSelectedTabBasedOnCaption(CULabelling.getString("CategorieLabel"));

        }


        override protected void OnInit(EventArgs e)
        {
            InitializeComponent();
            base.OnInit(e);
        }

        private void InitializeComponent()
        {
            this.MediaGrid.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.MediaGrid_ItemDataBound);
        }

		
		/// <summary>
		/// Walks every grid row in step with DataKeys, so row i's media id is DataKeys[i]: a ticked
		/// box adds a link for the contact unless searchContactMedia already finds one, and an
		/// unticked box deletes the link.
		/// </summary>
		protected void Save_Click(object sender, System.EventArgs e)
		{
            string strRedirectFlag = ContactCategories1.redirectFlag;

            CheckBox Check;
            for (int i = 0; i < MediaGrid.Items.Count; i++)
            {
                Check = (CheckBox)MediaGrid.Items[i].Cells[1].FindControl("ckbMedia");
                if (Check.Checked)
                {
                    DSMedia = Contact.searchContactMedia(MediaGrid.DataKeys[i].ToString(), Request.QueryString["ContactID"].ToString());
                    if (DSMedia.Tables[0].Rows.Count == 0)
                    {
                        Contact.saveMedia(MediaGrid.DataKeys[i].ToString(), Request.QueryString["ContactID"].ToString());
                    }
                }
                else
                {
                    Contact.deleteMedia(MediaGrid.DataKeys[i].ToString(), Request.QueryString["ContactID"].ToString());
                }
            }
            // The category control's redirectFlag picks the next page: "1" goes to address.aspx,
            // "2" to activity.aspx, and any other value stays on this page.
            switch (strRedirectFlag)
            {

                case "1":
                    Response.Redirect("address.aspx?ContactID=" + Request.QueryString["ContactID"].ToString());
                    break;
                case "2":
                    Response.Redirect("../address/activity.aspx?ContactID=" + Request.QueryString["ContactID"].ToString());
                    break;
                
            }
        }

        /// <summary>
        /// Runs during DataBind for each data row, skipping header and footer; the checkbox is
        /// ticked only when the DSMedia row at the same index has checked = "1".
        /// </summary>
        private void MediaGrid_ItemDataBound(object sender, DataGridItemEventArgs e)
        {
            if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
            {
                CheckBox Check = (CheckBox)e.Item.FindControl("ckbMedia");
                if (DSMedia.Tables[0].Rows[e.Item.ItemIndex]["checked"].ToString() == "1")
                {
                    Check.Checked = true;
                }
                else
                {
                    Check.Checked = false;
                }
            }
        }

         /// <summary>
         /// Each list holds comma-separated "a-b" pairs; each pair calls the save procedure with b,
         /// the contact id, a, and a flag of 1 for checked or 0 for unchecked. Example: "12-5"
         /// checked for contact 7 gives the arguments 5,7,12,1.
         /// </summary>
         [WebMethod]
        public static void SaveCategoryTopicRight(string contactId, string checkedRightCatTopic, string uncheckedRightCatTopic) 
        {
            char[] splitLevel1 = { ',' };
            char[] splitLevel2 = { '-' };
            string[] checkedRightCatTopicArray = new string[1];
            string[] uncheckedRightCatTopicArray;
            // A null list is skipped, and empty entries from doubled commas are dropped by
            // RemoveEmptyEntries.
            if (checkedRightCatTopic != null)
            {
                checkedRightCatTopicArray = checkedRightCatTopic.Split(splitLevel1, StringSplitOptions.RemoveEmptyEntries);

                foreach (string key in checkedRightCatTopicArray)
                {
                    string[] keySplit = key.Split(splitLevel2);
                    // A pair without "-" or with a non-numeric part throws, after the earlier
                    // pairs were already saved.
                    DB.Execute("udsp_NL_CONTACT_CATEGORIES_TOPICS_RIGHTS_save " + int.Parse(keySplit[1]) + "," + int.Parse(contactId) + "," + int.Parse(keySplit[0]) + ",1");
                }
            }
                uncheckedRightCatTopicArray = new string[1];
            if (uncheckedRightCatTopic != null)
            {
                uncheckedRightCatTopicArray = uncheckedRightCatTopic.Split(splitLevel1, StringSplitOptions.RemoveEmptyEntries);
                       foreach (string key in uncheckedRightCatTopicArray)
                {
                    string[] keySplit = key.Split(splitLevel2);
                    DB.Execute("udsp_NL_CONTACT_CATEGORIES_TOPICS_RIGHTS_save " + int.Parse(keySplit[1]) + "," + int.Parse(contactId) + "," + int.Parse(keySplit[0]) + ",0");
                }
            }
        }
    }
}
