/*
 * Shows a form for the employee report: on first load it fills a responsible-user list and a
 * status list and sets the page texts through a labelling object for the user's interface
 * language. The generate button then sends the chosen values as a query string to showreport.aspx.
 * Page_Load must create that labelling object before InitList and Labelling run, since both read
 * it.
 */
using Renmenex.ContentUpdate;
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

namespace Renmenex.Reports.UI.tool.Reports
{
    public partial class Employee_Report : System.Web.UI.Page
    {
        /// <summary>
        /// Created in Page_Load from the interface language id; stays null if reading that id
        /// throws, in which case no list or text is filled.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        protected Int32 MaskLanguage;
        protected string ObjID;
        protected void Page_Load(object sender, EventArgs e)
        {
            // THIS MUST DO ErrorCase User is not Identifyed! Needed for Labelling
            MaskLanguage = 0;

            // One catch covers language lookup, labelling and list filling, so any failure there
            // is swallowed and the page renders with whatever was set before the exception.
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
                CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

                // Lists and texts are built only on the first request; on postbacks the controls
                // keep their items and selection through view state.
                if (!IsPostBack)
                {
                    InitList();
                    Labelling();
                }
            }
            catch
            {
                // does nothing
            }

            // Starts as "0" but is then overwritten by the obj_id query value, which is null when
            // that parameter is absent.
            ObjID = "0";
            try
            {
                ObjID = Request.QueryString["obj_id"];
            }
            catch
            {
                // does nothing
            }
        }

        private void Labelling()
        {
            this.Page.Title = CULabelling.getString("RenmenexReportLabel");
            ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");
            Tab1.InnerText = CULabelling.getString("EmployeeLabel");
            ResponsibleLabel.InnerText = CULabelling.getString("ResponsibleLabel");
            DateFromLabel.InnerText = CULabelling.getString("DateFromLabel");
            DateToLabel.InnerText = CULabelling.getString("DateToLabel");
            GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");
            StatusLabel.InnerText = CULabelling.getString("StatusLabel");
        }

        private void InitList()
        {
            // Verantwortlich
            Users RSResponsible = new Users(true);
            ResponsibleDropDown.DataSource = RSResponsible;
            ResponsibleDropDown.DataTextField = "UserName";
            ResponsibleDropDown.DataValueField = "Id";
            ResponsibleDropDown.DataBind();

            // Items go in at fixed positions 0 to 3 with the first selected, so the value "9" is
            // posted as status unless the user picks another entry.
            StatusDropDown.Items.Insert(0, new ListItem(CULabelling.getString("AllLabel"), "9"));
            StatusDropDown.Items.Insert(1, new ListItem(CULabelling.getString("ProvisionallyLabel"), "0"));
            StatusDropDown.Items.Insert(2, new ListItem(CULabelling.getString("DefinitelyLabel"), "1"));
            StatusDropDown.Items.Insert(3, new ListItem(CULabelling.getString("BookedLabel"), "2"));
            StatusDropDown.SelectedIndex = 0;
        }

        protected void GenerateButton_Click(object sender, EventArgs e)
        {

            string reportType = "re_employee_report";

            string reportParams = "?report=" + reportType;
            reportParams += "&lang=0";
            reportParams += "&user=" + HttpUtility.UrlEncode(ResponsibleDropDown.SelectedValue);
            // An empty date box is sent as 0. Example: user "5", both dates empty and status "9"
            // give ?report=re_employee_report&lang=0&user=5&von=0&bis=0&status=9.
            if (DateFromTextBox.Text == "")
            {
                reportParams += "&von=0";
            }
            else
            {
                reportParams += "&von=" + HttpUtility.UrlEncode(DateFromTextBox.Text);
            }
            
            if (DateToTextBox.Text == "")
            {
                reportParams += "&bis=0";
            }
            else
            {
                reportParams += "&bis=" + HttpUtility.UrlEncode(DateToTextBox.Text);
            }
            reportParams += "&status=" + HttpUtility.UrlEncode(StatusDropDown.SelectedValue);
            Response.Redirect("showreport.aspx" + reportParams);
        }
    }
}
