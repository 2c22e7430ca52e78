/*
 * A user control listing one contact's expenses for one report date in a grid with a daily total.
 * Setting CU_Contact or CurrentReportDate stores the value in view state and calls InitGrid, which
 * binds only when both hold something other than empty or "0". During binding, Grid_RowDataBound
 * resets the total at the header, fills each row's texts, command arguments and delete popup, adds
 * the row total, and writes the sum in the footer. Edit and copy requests go to the host through
 * the EditExpense and CopyExpense events, while deletion happens here and the grid is rebound.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.Reporting.UI.tool.Reporting.controls;
using Renmenex.Reporting;
using Renmenex.Labelling;
using Renmenex.ContentUpdate;
using AjaxControlToolkit;
using Renmenex.Contact;


namespace Renmenex.Reporting.UI.tool.Reporting.controls
{
    public partial class ExpenseOverview : System.Web.UI.UserControl
    {
        Delegates.ActionEventHandler ev_EditExpense;
        Delegates.ActionEventHandler ev_CopyExpense;
        /// <summary>
        /// Sum of the "total" column for the binding in progress; it only holds a meaningful value
        /// between the header and footer events of one DataBind.
        /// </summary>
        double dailytotalcounter = 0;

        public event Delegates.ActionEventHandler EditExpense
        {
            add
            {
                ev_EditExpense += value;
            }
            remove
            {
                ev_EditExpense -= value;
            }
        }
        public event Delegates.ActionEventHandler CopyExpense
        {
            add
            {
                ev_CopyExpense += value;
            }
            remove
            {
                ev_CopyExpense -= value;
            }
        }

        

        /// <summary>
        /// Returns "0" when nothing is stored, which InitGrid treats the same as unset.
        /// </summary>
        public string CU_Contact
        {
            get
            {
                if (ViewState["contactid"] == null)
                {
                    return "0";
                }
                else 
                {
                    return ViewState["contactid"].ToString();
                }
            }
            set
            {
                ViewState["contactid"] = value;
                // Each assignment rebinds at once, so setting contact and date one after the other
                // can bind twice when the other value was already stored.
                InitGrid();
            }
        }
        public string CurrentReportDate
        {
            get
            {
                if (ViewState["CurrentReportDate"] == null)
                {
                    return "0";
                }
                else
                {
                    return ViewState["CurrentReportDate"].ToString();
                }
            }
            set
            {
                ViewState["CurrentReportDate"] = value;
                InitGrid();
            }
        }

        protected Renmenex.Labelling.Labelling CULabelling;
        protected int MaskLanguage;
        /// <summary>
        /// Like the service form, a failure to read the UI language is swallowed and MaskLanguage
        /// keeps its value.
        /// </summary>
        private void InitLabelling()
        {
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            }
            catch
            {
            }
            CULabelling = new Renmenex.Labelling.Labelling(
                        MaskLanguage);
        }

        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
            {
                InitLabelling();
                Labelling();
            }
        }

        private void Labelling()
        {
            dailyTotalLabel.Text = CULabelling.getString("TagestotalLabel") + ":";
            titleliteral.Text = CULabelling.getString("TagesübersichtLabel");
            // Indexes 0 to 5 must match the column order of ExpenseGrid in the markup.
            ExpenseGrid.Columns[0].HeaderText = CULabelling.getString("KundeLabel");
            ExpenseGrid.Columns[1].HeaderText = CULabelling.getString("ProjectLabel");
            ExpenseGrid.Columns[2].HeaderText = CULabelling.getString("TextLabel");
            ExpenseGrid.Columns[3].HeaderText = CULabelling.getString("QuantityLabel");
            ExpenseGrid.Columns[4].HeaderText = CULabelling.getString("BetragLabel");
            ExpenseGrid.Columns[5].HeaderText = CULabelling.getString("TotalLabel");
        }

        public void InitGrid()
        {
            // A property setter can call this before Page_Load, and on postbacks Page_Load builds
            // no lookup, yet row binding needs the captions, so the lookup is created here when
            // missing.
            if (CULabelling == null)
                InitLabelling();
            // The getter never yields null, so the real checks are for "" and "0".
            if (this.CU_Contact != null && this.CU_Contact != "" && this.CU_Contact != "0"
                && CurrentReportDate != null && CurrentReportDate != "" && CurrentReportDate != "0")
                {
                ExpenseGrid.DataSource = Renmenex.Reporting.Expenses.GetExpenses(CurrentReportDate, this.CU_Contact);
                ExpenseGrid.DataBind();
            }
        }


        protected void Grid_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            //RowDataBound event
            if (e.Row.RowType == DataControlRowType.Header)
            {
                //HeaderTemplate
                dailytotalcounter = 0;
            }

            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                //ItemTemplate
                Literal kundeliteral = (Literal)e.Row.FindControl("kundeliteral");
                Literal projektliteral = (Literal)e.Row.FindControl("projektliteral");
                ImageButton editbutton = (ImageButton)e.Row.FindControl("EditButton");
                ImageButton copybutton = (ImageButton)e.Row.FindControl("CopyButton");
                System.Web.UI.WebControls.Image deletebutton = (System.Web.UI.WebControls.Image)e.Row.FindControl("DeleteImage");
                HyperLink cancelbutton = (HyperLink)e.Row.FindControl("CancelButton");
                LinkButton okbutton = (LinkButton)e.Row.FindControl("OkButton");
                HtmlContainerControl deletelabel = (HtmlContainerControl)e.Row.FindControl("DeleteLabel");
                PopupControlExtender popupextender = (PopupControlExtender)e.Row.FindControl("popupextender");
                cancelbutton.Text = CULabelling.getString("NoButton");
                okbutton.Text = CULabelling.getString("YesButton");
                deletelabel.InnerText = CULabelling.getString("DeleteReportMessage"); 

                DataRowView drv =
                (DataRowView)e.Row.DataItem;
                // Running sum; rows with totals 12.5 and 7.5 leave 20 for the footer.
                dailytotalcounter += DB.ToDouble(drv["total"]);

                // Names are HTML-encoded because a Literal writes its text into the page as
                // markup.
                kundeliteral.Text = HttpUtility.HtmlEncode(DB.ToString(drv["company"]));
                projektliteral.Text = HttpUtility.HtmlEncode(DB.ToString(drv["project_name"]));
                // OK (the delete confirmation), edit and copy all carry the expense id, so each
                // handler knows which row was clicked.
                okbutton.CommandArgument = editbutton.CommandArgument = copybutton.CommandArgument = DB.ToString(drv["expense_id"]);
                // The behavior id and the hide call use the same name; expense 42 gives popup42 in
                // both, so No closes that row's own popup.
                cancelbutton.NavigateUrl = "javascript:$find('popup" + DB.ToString(drv["expense_id"]) + "').hidePopup();";
                popupextender.BehaviorID = "popup" + DB.ToString(drv["expense_id"]);

                editbutton.AlternateText = CULabelling.getString("EditEntryButton");
                copybutton.AlternateText = CULabelling.getString("CopyEntryButton");
                deletebutton.AlternateText = CULabelling.getString("DeleteEntryButton");

                if (DB.ToInt32(drv["fk_expense_state_type_id"]) == 2)
                {
                    //Expense bereits abgerechnet daher die Delete Option nicht anzeigen
                    popupextender.Enabled = false;
                }
            }

            if (e.Row.RowType == DataControlRowType.Footer)
            {
                //FooterTemplate
                dailyTotal.Text = dailytotalcounter.ToString("###,##0.00");
            }
        }

        /// <summary>
        /// Passes the clicked expense id to EditExpense as the event argument.
        /// </summary>
        protected void CutExpense(object sender, CommandEventArgs e)
        {
            ev_EditExpense(null, e.CommandArgument);
        }

        protected void Copy(object sender, CommandEventArgs e)
        {
            ev_CopyExpense(null, e.CommandArgument);
        }

        /// <summary>
        /// Sender is the row's OK button, whose CommandArgument holds the expense id; rebinding
        /// afterwards drops the row and recalculates the total.
        /// </summary>
        protected void DeleteExpense(object sender, object e)
        {
            LinkButton deletebutton = (LinkButton)sender;
            Renmenex.Reporting.Expenses.DeleteExpense(deletebutton.CommandArgument);
            InitGrid();
        }

    }
}
