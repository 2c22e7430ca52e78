/*
 * Sets up the change-position page of the form configuration. Page_Load resolves the UI language,
 * builds the seven-tab form bar with this page's tab selected, and loads the form's text by the
 * obj_id query value. It hands that text, with the form query value, to the ChangePosition1
 * control. Lookup failures are swallowed and leave an empty form text.
 */
using System;
using System.Data;
using System.Resources;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using Renmenex.ContentUpdate;


namespace Renmenex.Contact.UI.Address
{
	public class ChangePosition : System.Web.UI.Page
	{
        protected Labelling LocRM;
        protected System.Data.DataSet DSTabBar;
        protected System.Data.DataSet DSTabPosition;
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// UI language id as text; it stays "0" when the identity lookup throws.
        /// </summary>
        protected string MaskLanguage;
        /// <summary>
        /// formText of the matching NL_FORM row, or "" when the lookup fails.
        /// </summary>
        protected string inpFormTxt;
        protected HtmlHead Head1;
        protected HtmlGenericControl TitleLabel;
        protected controls.TabBar TabBar2;
        protected controls.ChangePosition ChangePosition1;

		protected void Page_Load(object sender, System.EventArgs e)
		{
            inpFormTxt = "";
            MaskLanguage = "0";
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
            }
            catch
            {
            }

            // The string is always numeric here, being either "0" or an int's ToString, so
            // Convert.ToInt32 cannot fail.
            CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));


            // The same seven tabs are built by FormIPRestriction; every link forwards the form and
            // obj_id query values, and the first caption is fixed text rather than a label lookup.
            string[] captions = new string[7];
            string[] title = new string[7];
            captions[0] = "Formular Settings";
            title[0] = "../FormSettings.aspx?obj_id=" + Request.QueryString["obj_id"] + "&form=" + Request.QueryString["form"];
            captions[1] = CULabelling.getString("FormularCategoriesNewsletterLabel");
            title[1] = "../FormCategories.aspx?obj_id=" + Request.QueryString["obj_id"] + "&form=" + Request.QueryString["form"] + "&type=1";
            captions[2] = CULabelling.getString("FormularCategoriesCampaignLabel");
            title[2] = "../FormCategories.aspx?obj_id=" + Request.QueryString["obj_id"] + "&form=" + Request.QueryString["form"] + "&type=2";
            captions[3] = CULabelling.getString("FormularFieldsLabel");
            title[3] = "../FormFields.aspx?form=" + Request.QueryString["form"] + "&obj_id=" + Request.QueryString["obj_id"];
            captions[4] = CULabelling.getString("ChangePositionLabel");
            title[4] = "../ChangePosition.aspx?form=" + Request.QueryString["form"] + "&obj_id=" + Request.QueryString["obj_id"];
            captions[5] = CULabelling.getString("FormularCategoriesMandatoryLabel");
            title[5] = "../FormCategoriesMandatory.aspx?form=" + Request.QueryString["form"] + "&obj_id=" + Request.QueryString["obj_id"];
            captions[6] = CULabelling.getString("FormularIPRestrictionLabel");
            title[6] = "../FormIPRestriction.aspx?form=" + Request.QueryString["form"] + "&obj_id=" + Request.QueryString["obj_id"];

            TabBar2.TabCaption = captions;
            TabBar2.TabLinks = title;
            // SelectedTab is a zero-based index: 4 picks the ChangePositionLabel tab at
            // captions[4].
            TabBar2.SelectedTab = 4;

            this.TitleLabel.InnerText = CULabelling.getString("ChangePositionLabel");

            try
            {
                // A missing or non-numeric obj_id makes int.Parse throw; that, an empty result or
                // a DBNull formText all end in the empty catch and leave inpFormTxt as "".
                DSTabPosition = DB.GetDataset("SELECT * FROM NL_FORM WHERE status = 1 AND form_id = " + int.Parse(Request.QueryString["obj_id"]));
                inpFormTxt = (string)DSTabPosition.Tables[0].Rows[0]["formText"];
            }
            catch
            {
            }

            // The control gets the form query value as its id, while the text lookup above used
            // obj_id.
            ChangePosition1.FormID = Request.QueryString["form"];
            ChangePosition1.inpFormText = inpFormTxt;
        }

        override protected void OnInit(EventArgs e)
        {
            InitializeComponent();
            base.OnInit(e);
        }

        private void InitializeComponent()
        {

        }
	}
}
