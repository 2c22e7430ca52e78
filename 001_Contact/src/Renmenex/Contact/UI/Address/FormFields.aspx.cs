/*
 * Shows the form-fields editor for one form. It builds the shared seven-tab navigation with the
 * fields tab (index 3) selected. It then looks up the stored form text and passes it, together
 * with the form query value, to the FieldsList2 control. The form record is found by parsing
 * obj_id as an integer and querying NL_FORM for an active row (status = 1) with that form_id. If
 * that lookup fails for any reason, inpFormTxt stays empty, so the control still receives a
 * defined value. Failures include a missing or non-numeric obj_id, no matching row, or a formText
 * that is not a string.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;


namespace Renmenex.Contact.UI.Address
{
    public partial class FormFields : System.Web.UI.Page
    {
        protected Labelling LocRM;
        protected DataSet DSTabBar, DSTabPosition;
        protected Renmenex.Labelling.Labelling CULabelling;
        protected String MaskLanguage;
        /// <summary>
        /// Reset to an empty string on every request and replaced only when the database lookup
        /// succeeds.
        /// </summary>
        protected String inpFormTxt;

        protected void Page_Load(object sender, EventArgs e)
        {
            inpFormTxt = "";

            MaskLanguage = "0";
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
            }
            catch { }
            // If the identity lookup above threw, MaskLanguage is still "0" and the labels load
            // for language 0.
            CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));


            string[] tablink = new string[7];
            string[] tabcaption = new string[7];
            tabcaption[0] = "Formular Settings";
            tablink[0] = "../FormSettings.aspx?obj_id=" + Request.QueryString["obj_id"] + "&form=" + Request.QueryString["form"];
            tabcaption[1] = CULabelling.getString("FormularCategoriesNewsletterLabel");
            tablink[1] = "../FormCategories.aspx?obj_id=" + Request.QueryString["obj_id"] + "&form=" + Request.QueryString["form"] + "&type=1";
            tabcaption[2] = CULabelling.getString("FormularCategoriesCampaignLabel");
            tablink[2] = "../FormCategories.aspx?obj_id=" + Request.QueryString["obj_id"] + "&form=" + Request.QueryString["form"] + "&type=2";
            tabcaption[3] = CULabelling.getString("FormularFieldsLabel");
            tablink[3] = "../FormFields.aspx?form=" + Request.QueryString["form"] + "&obj_id=" + Request.QueryString["obj_id"];
            tabcaption[4] = CULabelling.getString("ChangePositionLabel");
            tablink[4] = "../ChangePosition.aspx?form=" + Request.QueryString["form"] + "&obj_id=" + Request.QueryString["obj_id"];
            tabcaption[5] = CULabelling.getString("FormularCategoriesMandatoryLabel");
            tablink[5] = "../FormCategoriesMandatory.aspx?form=" + Request.QueryString["form"] + "&obj_id=" + Request.QueryString["obj_id"];
            tabcaption[6] = CULabelling.getString("FormularIPRestrictionLabel");
            tablink[6] = "../FormIPRestriction.aspx?form=" + Request.QueryString["form"] + "&obj_id=" + Request.QueryString["obj_id"];

            TabBar2.TabCaption = tabcaption;
            TabBar2.TabLinks = tablink;

            // Index 3 is the fields tab, whose link points back to this page.
            TabBar2.SelectedTab = 3;
            TitleLabel.InnerText = CULabelling.getString("FormularFieldsLabel");

            try
            {
                // Int32.Parse throws for a null or non-numeric obj_id, so only an integer reaches
                // the query text. The catch below turns any such failure into the empty default.
                int objId = Int32.Parse(Request.QueryString["obj_id"]);
                DSTabPosition = DB.GetDataset("SELECT * FROM NL_FORM WHERE status = 1 AND form_id = " + objId);
                // Rows[0] throws when no active row matches, and that exception lands in the same
                // catch.
                inpFormTxt = (String)DSTabPosition.Tables[0].Rows[0]["formText"];
            }
            catch { }

            // FormID is taken from the form query value, while the text above was looked up by
            // obj_id.
            FieldsList2.FormID = Request.QueryString["form"];

            FieldsList2.inpFormText = inpFormTxt;


        }

        protected override void OnInit(EventArgs e)
        {

            //
            // CODEGEN: Dieser Aufruf ist für den ASP.NET-Webformular-Designer erforderlich.
            //
            InitializeComponent();
            base.OnInit(e);
        }

        private void InitializeComponent()
        {
        }

    }
}
