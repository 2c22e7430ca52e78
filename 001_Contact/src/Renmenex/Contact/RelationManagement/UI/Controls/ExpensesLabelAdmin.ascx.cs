/*
 * Lets an administrator edit three expense-type label texts for a language picked from a dropdown
 * of active languages. Page_Load sets up captions in the UI language and, on the first request
 * only, binds the dropdown and calls FillFields to load the picked language's three stored texts.
 * Save_Click sends three fixed keys with the three text box values and the language to
 * CR_SaveExpensesLabel. Cancel and a language change both call FillFields again, which throws away
 * unsaved edits. FillFields reads the dropdown's selected value, so it must run after DataBind.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using Renmenex.ContentUpdate;


using Renmenex.Labelling;



namespace Renmenex.Contact.RelationManagement.UI.Controls
{
    /// <summary>
    /// Admin control for editing the three expense-type labels of one language. Labels are read
    /// through Renmenex.Contact.Labelling and written back through CR_SaveExpensesLabel.
    /// </summary>
    public class ExpensesLabelAdmin : System.Web.UI.UserControl
    {
        protected System.Web.UI.WebControls.Label lblError;
        protected System.Data.DataSet DSLanguage;
        protected Renmenex.Contact.Labelling LocRM;

        protected System.Web.UI.WebControls.Label Label1;

        protected Renmenex.Labelling.Labelling CULabelling;
        protected string MaskLanguage;

        protected System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lbl_expenses1;
        protected System.Web.UI.WebControls.TextBox txt_expenses1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lbl_expenses2;
        protected System.Web.UI.WebControls.TextBox txt_expenses2;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lbl_expenses3;
        protected System.Web.UI.WebControls.TextBox txt_expenses3;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lbl_language;
        protected System.Web.UI.WebControls.DropDownList ddl_fk_language_id;
        protected System.Web.UI.WebControls.Button butSave;
        protected System.Web.UI.WebControls.Button butCancel;

        protected void Page_Load(object sender, System.EventArgs e)
        {
            // "0" is the fallback when reading the UI language throws. The empty catch keeps it,
            // so Convert.ToInt32 below always gets a numeric string.
            MaskLanguage = "0";
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
            }
            catch
            {
            }
            // labeling
            CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));

            // Binding and filling run only on the first request so that postbacks keep the posted
            // language and the typed texts. Rebinding would reset the dropdown to its first item
            // and overwrite the edits.
            if (!this.Page.IsPostBack)
            {
                DSLanguage = DB.GetDataset("Select language_id , name From Language Where active = 1");

                ddl_fk_language_id.DataSource = DSLanguage;
                ddl_fk_language_id.DataTextField = "name";
                ddl_fk_language_id.DataValueField = "language_id";
                ddl_fk_language_id.DataBind();

                FillFields();
            }

            // Captions are set on every request from the UI-language labelling. They do not depend
            // on the language chosen in the dropdown.
            TitleLabel.InnerText = CULabelling.getString("CostTypeTabLabel");
            lbl_expenses1.InnerText = CULabelling.getString("ExpensesLabel") + " 1";
            lbl_expenses2.InnerText = CULabelling.getString("ExpensesLabel") + " 2";
            lbl_expenses3.InnerText = CULabelling.getString("ExpensesLabel") + " 3";
            lbl_language.InnerText = CULabelling.getString("LanguageLabel");
            

            butSave.Text = CULabelling.getString("SaveButton");
            butCancel.Text = CULabelling.getString("CancelButton");
        }

        /// <summary>
        /// Loads texts for the dropdown's selected language, not the UI language, through a new
        /// labelling object. The keys ExpensesLabel1 to 3 are the same keys Save_Click writes, so a
        /// save followed by FillFields shows the stored values.
        /// </summary>
        private void FillFields()
        {
            LocRM = new Renmenex.Contact.Labelling(ddl_fk_language_id.SelectedValue);

            txt_expenses1.Text = LocRM.GetString("ExpensesLabel1");
            txt_expenses2.Text = LocRM.GetString("ExpensesLabel2");
            txt_expenses3.Text = LocRM.GetString("ExpensesLabel3");
        }

        #region Vom Web Form-Designer generierter Code

        override protected void OnInit(EventArgs e)
        {
            //
            // CODEGEN: Dieser Aufruf ist für den ASP.NET Web Form-Designer erforderlich.
            //
            InitializeComponent();
            base.OnInit(e);
        }
        
        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung. Der Inhalt der Methode darf
        /// nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {

        }
        #endregion

        /// <summary>
        /// Each fixed key is paired with the text box of the same number, so "ExpensesLabel2" gets
        /// txt_expenses2.Text. The selected value is a string and is assigned to an Int parameter.
        /// The boxes are not reloaded after the save.
        /// </summary>
        protected void Save_Click(object sender, System.EventArgs e)
        {
            SqlParameter[] param = new SqlParameter[7];

            param[0] = new SqlParameter("@expenses1_label", SqlDbType.VarChar, 50);
            param[0].Value = "ExpensesLabel1";
            param[1] = new SqlParameter("@expenses2_label", SqlDbType.VarChar, 50);
            param[1].Value = "ExpensesLabel2";
            param[2] = new SqlParameter("@expenses3_label", SqlDbType.VarChar, 50);
            param[2].Value = "ExpensesLabel3";

            param[3] = new SqlParameter("@expenses1_value", SqlDbType.Text, 50);
            param[3].Value = txt_expenses1.Text;
            param[4] = new SqlParameter("@expenses2_value", SqlDbType.Text, 50);
            param[4].Value = txt_expenses2.Text;
            param[5] = new SqlParameter("@expenses3_value", SqlDbType.Text, 50);
            param[5].Value = txt_expenses3.Text;

            param[6] = new SqlParameter("@language", SqlDbType.Int);
            param[6].Value = ddl_fk_language_id.SelectedValue;

            DB.ExecuteNonQuerySP("CR_SaveExpensesLabel", param);
        }




        /// <summary>
        /// Discards unsaved edits by reloading the stored values for the language that is currently
        /// selected.
        /// </summary>
        protected void Cancel_Click(object sender, System.EventArgs e)
        {
            FillFields();
        }

        /// <summary>
        /// Switching language replaces all three boxes with that language's stored texts. Any
        /// unsaved text for the previous language is lost.
        /// </summary>
        protected void ddl_fk_language_id_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            FillFields();
        }

    }
}
