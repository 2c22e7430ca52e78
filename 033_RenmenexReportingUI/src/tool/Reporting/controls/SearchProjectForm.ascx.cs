/*
 * Collects search criteria for projects, runs Project.Search and hands the result set to the host
 * page through TriggerAction. Text criteria have their single quotes doubled before the search,
 * and the same escaped criteria are kept in Session under "searcharray". An empty result only
 * shows a warning and raises no event.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Labelling = Renmenex.Labelling.Labelling;
using Renmenex.ContentUpdate;
using System.Web.SessionState;

namespace Renmenex.Reporting.UI.tool.Reporting.controls {
    public partial class SearchProjectForm : System.Web.UI.UserControl {

        protected Renmenex.Labelling.Labelling CULabelling;
        protected int MaskLanguage;

        public event Delegates.ActionEventHandler TriggerAction;


        protected void Page_Load(object sender, System.EventArgs e) {
            // Wired on every load, not only the first. Both date boxes call validatedate with both
            // client ids, so a change in either one checks the pair.
            this.DauerVonSearchBox.Attributes.Add("onblur", "validatedate('" + this.DauerVonSearchBox.ClientID + "', '" + this.DauerBisSearchBox.ClientID + "')");
            this.DauerBisSearchBox.Attributes.Add("onblur", "validatedate('" + this.DauerVonSearchBox.ClientID + "', '" + this.DauerBisSearchBox.ClientID + "')");
            try {
                MaskLanguage = Identity.UILanguageId;
            } catch { }
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

            if (!IsPostBack) {
                Labelling();
            }
        }

        private void Labelling() {
            KundeLabel.Text = CULabelling.getString("KundeLabel");
            ProjektLabel.Text = CULabelling.getString("ProjectLabel");
            OrtLabel.Text = CULabelling.getString("CityLabel");
            DauerVonLabel.Text = CULabelling.getString("DauervonLabel");
            DauerBisLabel.Text = CULabelling.getString("BisLabel");
            SaldoLabel.Text = CULabelling.getString("SaldoLabel");
            SearchButton.Text = CULabelling.getString("SearchButton");
            TitleLabel.InnerText = CULabelling.getString("ProjectSearchLabel");
            DauerVonButton.AlternateText = CULabelling.getString("CalendarButton");
            DauerBisButton.AlternateText = CULabelling.getString("CalendarButton");
        }

        /// <summary>
        /// Besides emptying every criterion box, this also hides the no-result warning.
        /// </summary>
        public void ClearForm() {
            KundeBox.Text = ProjektBox.Text = OrtBox.Text = DauerVonSearchBox.Text = DauerBisSearchBox.Text =
                SaldoBox.Text = "";
            WarningLI.Visible = false;
        }

        protected void SearchButton_Click(object sender, EventArgs e) {
            // When only the end date is filled in, it is moved to the start date and the end is
            // cleared. A search with just an end date therefore runs as one with just a start
            // date.
            if ((DauerVonSearchBox.Text == "") && (DauerBisSearchBox.Text != "")) {
                DauerVonSearchBox.Text = DauerBisSearchBox.Text;
                DauerBisSearchBox.Text = "";
            }

            DataSet results = Project.Search(
                KundeBox.Text.Replace("\'", "\'\'"),
                ProjektBox.Text.Replace("\'", "\'\'"),
                OrtBox.Text.Replace("\'", "\'\'"),
                DauerVonSearchBox.Text,
                DauerBisSearchBox.Text,
                SaldoBox.Text
            );
            Session.Add("searcharray", new string[]{
                KundeBox.Text.Replace("\'", "\'\'"), 
                ProjektBox.Text.Replace("\'", "\'\'"), 
                OrtBox.Text.Replace("\'", "\'\'"),
                DauerVonSearchBox.Text, 
                DauerBisSearchBox.Text, 
                SaldoBox.Text
            });

            // One hit clears the form before raising TriggerAction. Several hits keep the entries
            // and hide any earlier warning.
            switch (results.Tables[0].Rows.Count) {
                case 0:
                    NoResultLabel.Text = CULabelling.getString("NoProjectLabel");
                    WarningLI.Visible = true;
                    break;
                case 1:
                    ClearForm();
                    TriggerAction("", results);
                    break;
                default:
                    WarningLI.Visible = false;
                    TriggerAction("", results);
                    break;
            }

        }

        /// <summary>
        /// Both validators defer to Utility.ValidateDate, which receives the date box and the args
        /// by reference.
        /// </summary>
        protected void DauervonCustomValidator_ServerValidate(object source, ServerValidateEventArgs args) {
            Utility.ValidateDate(ref DauerVonSearchBox, ref args);
        }

        protected void DauerbisCustomValidator_ServerValidate(object source, ServerValidateEventArgs args) {
            Utility.ValidateDate(ref DauerBisSearchBox, ref args);
        }
    }
}
