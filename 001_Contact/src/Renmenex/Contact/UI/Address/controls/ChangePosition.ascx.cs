/*
 * Shows a form's fields as four reorderable lists and saves the new order back to the database. On
 * load it sets up the labelling for the user's interface language and, when a "form" query
 * parameter is present, first writes any posted reordering and then reads the fields back. The
 * fields are rendered into the literal as one list per panel. Saving runs before binding, so the
 * lists already show the order just submitted. The four panel titles are set on every load,
 * whether or not a form is given.
 */
#region namespace
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using Renmenex.Contact;
using static Renmenex.ContentUpdate.Utility;
using Renmenex.ContentUpdate;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.Labelling;
#endregion


namespace Renmenex.Contact.UI.Address.controls
{
    public class ChangePosition : System.Web.UI.UserControl
    {
        protected Labelling LocRM;
        protected Formfield Formfield;
        protected Renmenex.Labelling.Labelling CULabelling;
        protected int MaskLanguage;
        public string FormID;
        public string inpFormText;
        protected string inpText;
        protected HtmlGenericControl divPersonTitle;
        protected HtmlGenericControl divAddressTitle;
        protected HtmlGenericControl divContactTitle;
        protected HtmlGenericControl divInfoTitle;
        protected Literal ltrFormFields;


        #region events

        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {
                // If the language id can't be read, the catch falls back to 0 so the labelling
                // objects can still be built.
                MaskLanguage = Identity.UILanguageId;
            }
            catch
            {
                MaskLanguage = 0;
            }
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            LocRM = new Labelling(MaskLanguage.ToString());
            Formfield = new Formfield();
            inpText = CULabelling.getString("ChangePositionLabel");
            // With no "form" parameter, nothing is saved or rendered; an empty value falls back to
            // form "2".
            if (Request.QueryString["form"] != null)
            {
                string type = string.IsNullOrEmpty(Request.QueryString["form"]) ? "2" : Request.QueryString["form"];
                
                SaveChanges(type);
                BindFormFields(type);
            }

            divPersonTitle.InnerText = LocRM.GetString("pnlPerson");
            divAddressTitle.InnerText = LocRM.GetString("pnlAddress");
            divContactTitle.InnerText = LocRM.GetString("pnlContact");
            divInfoTitle.InnerText = LocRM.GetString("pnlInfo");
        }
        /// <summary>
        /// Segments between '/' are panels, with the first segment being panel 1, and items between
        /// '-' are positions within that panel. Each item's text before '_' is the field id and the
        /// text after it is ignored. This matches the "{formfield_id}_{panel}" ids that WritePanel
        /// writes. For example, "7_1-9_1/3_2//" gives field 7 panel 1 position 1, field 9 panel 1
        /// position 2, and field 3 panel 2 position 1.
        /// </summary>
        public void SaveChanges(string formId)
        {
            // elements look like this id=page5_2-page3_3/page4_1-page6_4//
            if (Request.Form["inputChanges"] == null || String.IsNullOrEmpty(Request.Form["inputChanges"])
                || Request.Form["inputChanges"].Equals("///")) return;
            string entireChanges = Request.Form["inputChanges"];
            string[] entireChangesArr = entireChanges.Split('/');
            // "///" is the value sent when all four panels are empty, with three separators and
            // nothing between them, so there is nothing to store.
            if (entireChangesArr == null || entireChangesArr.Length == 0) return;
            for(int m = 0; m < entireChangesArr.Length; m++)
            {
                // An empty segment is skipped, but it still uses up a panel number because m keeps
                // counting.
                if (String.IsNullOrEmpty(entireChangesArr[m])) continue;
                string[] changesArr = entireChangesArr[m].Split('-');
                if (changesArr == null || changesArr.Length == 0) continue;
                for (int i = 0; i < changesArr.Length; i++)
                {
                    string[] fieldId = changesArr[i].Split('_');
                    string formFieldId = fieldId[0];
                    string obsolete = fieldId[1];
                    int pos = i + 1;
                    UpdateFieldPosition(formFieldId, pos, m + 1, formId);
                }
            }
            

        }
        /// <summary>
        /// Runs one parameterised UPDATE per field, with no transaction around them. A failure is
        /// logged and swallowed, so SaveChanges goes on with the remaining fields.
        /// </summary>
        public void UpdateFieldPosition(string formFieldId, int pos, int panel, string formId)
        {
            try
            {
                string sql = string.Empty;
                sql += " UPDATE NL_FORM_FORMFIELD SET panelposition = @pos, panel = @panel WHERE fk_formfield_id = @formFieldId AND fk_form_id = @formId ";
                SqlParameter[] sqlPage = new SqlParameter[] {
                    new SqlParameter("pos", pos), new SqlParameter("formFieldId", formFieldId), new SqlParameter("panel", panel),
                    new SqlParameter("formId", formId)
                    };

                SqlHelper.ExecuteNonQuery(DB.Connection, CommandType.Text, sql, sqlPage);
            }
            catch (Exception ex)
            {
                DevLog.Write("ChangePosition", "ChangePosition.ascx.cs", "UpdateFieldPosition method", ex.Message);
            }
        }

        /// <summary>
        /// The query sorts by panel and then by position, so each WritePanel pass emits its items
        /// in saved order. Only panels 1 to 4 are rendered; rows with any other panel value are
        /// never shown.
        /// </summary>
        public void BindFormFields(string type)
        {
            try
            {
                string sql = string.Empty;
                sql += " SELECT NL_FORM_FORMFIELD.fk_formfield_id  as formfield_id, NL_FORMFIELD.formfield,NL_FORMFIELD.description, NL_FORM_FORMFIELD.visible, ";
                sql += " NL_FORM_FORMFIELD.panel, NL_FORM_FORMFIELD.panelposition, NL_FORM_FORMFIELD.overwrite, NL_FORMFIELD.short_name, NL_FORMFIELD.param_type ";
                sql += " FROM NL_FORM_FORMFIELD INNER JOIN  NL_FORMFIELD ON NL_FORM_FORMFIELD.fk_formfield_id = NL_FORMFIELD.formfield_id ";
                sql += " WHERE (NL_FORM_FORMFIELD.fk_form_id = @type) ORDER BY NL_FORM_FORMFIELD.panel, NL_FORM_FORMFIELD.panelposition ";

                SqlParameter[] sqlContact = new SqlParameter[] {
                    new SqlParameter("type", type)
                    };



                DataSet ds = SqlHelper.ExecuteDataset(DB.Connection, CommandType.Text, sql, sqlContact);

                // When no table comes back, the literal keeps its previous text.
                if (ds == null || ds.Tables == null || ds.Tables.Count <= 0) return;
                var dt = ds.Tables[0];

                string ulContent1 = WritePanel(dt,"1");
                ulContent1 += WritePanel(dt, "2");
                ulContent1 += WritePanel(dt, "3");
                ulContent1 += WritePanel(dt, "4");

                ltrFormFields.Text = ulContent1;
            }
            catch (Exception ex)
            {
                DevLog.Write("ChangePosition", "ChangePosition.ascx.cs", "BindFormFields method", ex.Message);
            }
        }

        /// <summary>
        /// Builds one list for the given panel number by scanning every row and keeping those whose
        /// panel column, as text, equals the argument. The list id "sortable{panel}" and the item
        /// ids are what the posted "inputChanges" value is built from.
        /// </summary>
        public string WritePanel(DataTable dt, string panel)
        {
            string retVal = "";
            retVal += "<ul id=\"sortable" + panel + "\" class=\"connectedSortable ui-sortable\"> ";
            foreach (DataRow dr in dt.Rows)
            {
                if (panel.Equals(dr["panel"].ToString()))
                {

                    // The id and the description are HTML-encoded because both come from the
                    // database and end up inside markup.
                    retVal += "<li class=\"ui-state-" + panel + "\" id=\"" + HttpUtility.HtmlAttributeEncode(Convert.ToString(dr["formfield_id"])) + "_" + panel + "\">" + HttpUtility.HtmlEncode(Convert.ToString(dr["description"])) + "</li> ";
                }
            }
            retVal += "</ul> ";
            return retVal;
        }

        protected override void OnInit(EventArgs e)
        {
            // InitializeComponent is empty, so this only passes on to the base OnInit.
            InitializeComponent();
            base.OnInit(e);
        }

        private void InitializeComponent()
        {
        }

        #endregion
    }
}
