/*
 * Shows the time reports of one contact for one date. Setting CU_Contact or CurrentReportDate
 * stores the value in ViewState and calls InitGrid, which binds Report.GetReports only once both
 * are set and neither is "0". While rows bind, Grid_RowDataBound localizes each row, fills its
 * literals and adds its duration to dailytotalcounter, and the footer shows the sum as
 * hours:minutes. Edit and copy buttons raise EditReport or CopyReport with the report id, while
 * the delete confirmation popup deletes the report and rebinds.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using Renmenex.Reporting;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;

namespace Renmenex.Reporting.UI.tool.Reporting.controls
{
    public partial class Tagesuebersicht : System.Web.UI.UserControl
    {
        /// <summary>
        /// Both events carry the report id as the second argument and null as sender.
        /// </summary>
        public event Delegates.ActionEventHandler EditReport;
        public event Delegates.ActionEventHandler CopyReport;

        protected Renmenex.Labelling.Labelling CULabelling;
        protected int MaskLanguage;

        /// <summary>
        /// Defaults to "0", which InitGrid treats like empty and does not bind.
        /// </summary>
        public string CU_Contact
        {
            get { return (this.ViewState["contactid"] == null) ? "0" : this.ViewState["contactid"].ToString(); }
            set { this.ViewState["contactid"] = value; InitGrid(); }
        }

        /// <summary>
        /// Setting either property rebinds, but setting only one leaves the grid unbound until the
        /// other also holds a value.
        /// </summary>
        public string CurrentReportDate
        {
            get { return (this.ViewState["CurrentReportDate"] == null) ? "0" : this.ViewState["CurrentReportDate"].ToString(); }
            set { this.ViewState["CurrentReportDate"] = value; InitGrid(); }
        }

        // diese Funktion muss von allen aufgerufen werden, falls die Labellingklasse gebracht wird //
        private void InitLabelling() 
        {
            // Any failure to read the UI language is swallowed, leaving MaskLanguage at its
            // previous value (0 on a new instance).
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            }
            catch (Exception exc)
            {   
            };

            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
        
        }


        /// <summary>
        /// Runs on every request, including postbacks, so labels and column headers are rebuilt
        /// each time.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            this.Labelling();
        }

        /// <summary>
        /// Lieferbeschreibungen fr Platzhalter belegen
        /// </summary>
        public void Labelling()
        {
            InitLabelling();

            this.dailyTotalLabel.Text = CULabelling.getString("TagestotalLabel") + ":";
            this.TitleLiteral.Text = CULabelling.getString("TagesübersichtLabel");

            this.ReportGrid.Columns[0].HeaderText = CULabelling.getString("FromLabel") + "<br/>"
            + CULabelling.getString("ToLabel");

            this.ReportGrid.Columns[1].HeaderText = CULabelling.getString("KundeLabel") + "<br/>"
            + CULabelling.getString("ProjectLabel");

            this.ReportGrid.Columns[2].HeaderText = CULabelling.getString("SubProjectLabel") + "<br/>"
            + CULabelling.getString("DienstleistungLabel");

            this.ReportGrid.Columns[3].HeaderText = CULabelling.getString("VerLabel") + "<br/>"
            + CULabelling.getString("StaLabel");

            this.ReportGrid.Columns[4].HeaderText = CULabelling.getString("TextLabel");

            this.ReportGrid.Columns[5].HeaderText = CULabelling.getString("DauerLabel");
        }

        /// <summary>
        /// Running sum of minutes for the bound day: reset by InitGrid and by the header row,
        /// increased per data row and printed by the footer.
        /// </summary>
        private int dailytotalcounter;

        public void InitGrid()
        {
            // A property setter can call this before Page_Load has run, so the labelling object is
            // created here if it is still missing.
            if (CULabelling == null)
            {
                InitLabelling();
            }

            if (((this.CU_Contact != null) && (this.CU_Contact != "") && (this.CU_Contact != "0")))
            {
                if (((this.CurrentReportDate != null) && (this.CurrentReportDate != "") && (this.CurrentReportDate != "0")))
                {
                    this.dailytotalcounter = 0;
                    // Shows "00:00" ahead of the bind; a footer row overwrites it with the real
                    // sum.
                    this.dailyTotal.Text = (this.dailytotalcounter / 60).ToString("00") + ":" + (this.dailytotalcounter % 60).ToString("00");

                    ReportGrid.DataSource = Report.GetReports(this.CurrentReportDate, this.CU_Contact);
                    ReportGrid.DataBind();
                }
            }
        }

        protected void Grid_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            // Header cells are rewritten with the same texts as the column headers, using <br/>
            // for two-line captions.
            if (e.Row.RowType == DataControlRowType.Header)
            {
                e.Row.Cells[0].Text = CULabelling.getString("FromLabel") + "<br/>" + CULabelling.getString("ToLabel");
                e.Row.Cells[1].Text = CULabelling.getString("KundeLabel") + "<br/>" + CULabelling.getString("ProjectLabel");
                e.Row.Cells[2].Text = CULabelling.getString("SubProjectLabel") + "<br/>" + CULabelling.getString("DienstleistungLabel");
                e.Row.Cells[3].Text = CULabelling.getString("VerLabel") + "<br/>" + CULabelling.getString("StaLabel");
                e.Row.Cells[4].Text = CULabelling.getString("TextLabel");
                e.Row.Cells[5].Text = CULabelling.getString("DauerLabel");

                this.dailytotalcounter = 0;
            }

            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                Literal starttimeliteral = (Literal)e.Row.FindControl("startdateliteral");
                Literal endtimeliteral = (Literal)e.Row.FindControl("enddateliteral");
                Literal customerliteral = (Literal)e.Row.FindControl("kundeliteral");
                Literal projectliteral = (Literal)e.Row.FindControl("projektliteral");
                Literal subprojectliteral = (Literal)e.Row.FindControl("subprojektliteral");
                Literal servicesliteral = (Literal)e.Row.FindControl("dlliteral");
                Literal verliteral = (Literal)e.Row.FindControl("verliteral");
                Literal staliteral = (Literal)e.Row.FindControl("staliteral");
                Literal durationliteral = (Literal)e.Row.FindControl("durationliteral");

                ImageButton editbutton = (ImageButton)e.Row.FindControl("EditButton");

                ImageButton copybutton = (ImageButton)e.Row.FindControl("CopyButton");

                System.Web.UI.WebControls.Image deleteimage = (System.Web.UI.WebControls.Image)e.Row.FindControl("DeleteImage");

                HyperLink cancelbutton = (HyperLink)e.Row.FindControl("CancelButton");


                LinkButton okbutton = (LinkButton)e.Row.FindControl("OkButton");

                HtmlContainerControl deletelabel = (HtmlContainerControl)e.Row.FindControl("DeleteLabel");

                AjaxControlToolkit.PopupControlExtender popupextender = (AjaxControlToolkit.PopupControlExtender)e.Row.FindControl("popupextender");

                cancelbutton.Text = CULabelling.getString("NoButton");
                okbutton.Text = CULabelling.getString("YesButton");
                deletelabel.InnerText = CULabelling.getString("DeleteReportMessage");

                DataRowView data = (DataRowView)e.Row.DataItem;

                // duration is summed as minutes; for example, rows of 90 and 45 give 135, which
                // the footer shows as "02:15".
                this.dailytotalcounter += DB.ToInt32(data["duration"]);

                starttimeliteral.Text = DB.ToDateTime(data["startdate"]).ToString("HH:mm");
                endtimeliteral.Text = DB.ToDateTime(data["enddate"]).ToString("HH:mm");
                // Names are HTML-encoded because Literal text is written into the page as markup.
                customerliteral.Text = HttpUtility.HtmlEncode(DB.ToString(data["company"]));
                projectliteral.Text = HttpUtility.HtmlEncode(DB.ToString(data["project_name"]));
                subprojectliteral.Text = HttpUtility.HtmlEncode(DB.ToString(data["sub_project_name"]));
                servicesliteral.Text = HttpUtility.HtmlEncode(DB.ToString(data["service_name"]));
                // Only the first letter is shown, upper-cased; for example, "abc" gives "A".
                verliteral.Text = DB.ToString(data["profitability_name"]).Substring(0, 1).ToUpper();
                staliteral.Text = DB.ToString(data["state_name"]).Substring(0, 1).ToUpper();

                // The displayed duration is derived from the formatted HH:mm start and end texts,
                // not from the duration column summed above.
                durationliteral.Text = Utility.ValidateDuration(starttimeliteral.Text, endtimeliteral.Text);

                // The OK, edit and copy buttons all carry the report id, which CutReport, Copy and
                // DeleteReport read back.
                okbutton.CommandArgument = editbutton.CommandArgument = copybutton.CommandArgument = DB.ToString(data["report_id"]);
                
                // Each row's popup gets the BehaviorID "popup" plus the report id, for example
                // "popup42", and the No link looks up that id to hide only its own popup.
                cancelbutton.NavigateUrl = "javascript:$find('popup" + DB.ToString(data["report_id"]) + "').hidePopup();";
                popupextender.BehaviorID = "popup" + DB.ToString(data["report_id"]);

                editbutton.AlternateText = CULabelling.getString("EditEntryButton");

                copybutton.AlternateText = CULabelling.getString("CopyEntryButton");

                deleteimage.AlternateText = CULabelling.getString("DeleteEntryButton");

                // Prerequisites for Deletion //

                if(DB.ToInt32(data["fk_report_state_type_id"]) == 2) // closed reports may not be deleted //
                {                    
                    // With the extender disabled, the delete confirmation cannot open for this
                    // row.
                    popupextender.Enabled = false;
                }
            }

            if (e.Row.RowType == DataControlRowType.Footer)
            {
                this.dailyTotal.Text = (this.dailytotalcounter / 60).ToString("00") + ":" + (this.dailytotalcounter % 60).ToString("00");
            }
        }

        /// <summary>
        /// Forwards the clicked row's report id to EditReport listeners.
        /// </summary>
        protected void CutReport(object sender, CommandEventArgs e)
        {
            EditReport(null, e.CommandArgument);
        }

        protected void Copy(object sender, CommandEventArgs e)
        {
            CopyReport(null, e.CommandArgument);
        }

        /// <summary>
        /// sender is the popup's OK button. After deleting, InitGrid rebinds using the contact and
        /// date kept in ViewState.
        /// </summary>
        protected void DeleteReport(object sender, object e)
        {
            LinkButton editbutton = (LinkButton)sender;
            Report.DeleteReport(editbutton.CommandArgument);
            InitGrid();
        }
    }
}
