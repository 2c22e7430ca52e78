/*
 * Shows planned (Soll) against recorded (Ist) time for each subproject of one project, with a
 * total row built from Project.GetSollIst. Setting ProjectId stores it in view state, then loads
 * the short list and the totals. The toggle button switches between the short and full list
 * without recomputing totals. With no project set, the whole control is hidden.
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

namespace Renmenex.Reporting.UI.tool.Reporting.controls
{
    public partial class SubProjectGrid : System.Web.UI.UserControl
    {
        /// <summary>
        /// Created on each request because toggleButton_Click reads labels from it.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling = null;
        protected int MaskLanguage = 0;
 
        public String ProjectId
        {
            get
            {
                // A missing id reads as "0", which InitGrid treats as no project.
                if (ViewState["ProjectId"] == null) return "0";
                else return ViewState["ProjectId"].ToString();
            }
            set
            {
                ViewState["ProjectId"] = value;
                // true selects the short list; totals are computed only here.
                InitGrid(true);
                InitTotal();
            }
        }
        protected void Page_Load(object sender, EventArgs e)
        {   
            try
            {
                MaskLanguage = Identity.UILanguageId;
            }
            catch
            {
            }
            this.CULabelling = new Renmenex.Labelling.Labelling(this.MaskLanguage);	
            if (!IsPostBack)
            {
                Labelling();
            }
        }

        private void InitGrid(bool shortlist)
        {
            // A null, empty or "0" id clears the grid and hides the control.
            if (ProjectId != null && ProjectId != "" && ProjectId != "0")
            {
                DataSet ds = SubProject.GetSubprojectsForReporting(ProjectId, shortlist);
                SubprojectGridView.DataSource = ds;
                SubprojectGridView.DataBind();
                this.Visible = true;
            }
            else
            {
                SubprojectGridView.DataSource = null;
                SubprojectGridView.DataBind();
                this.Visible = false;
            }
        }

        private void InitTotal()
        {
            if (ProjectId != null && ProjectId != "")
            {
                // result[0] is multiplied by 60 to match result[1] before formatting and
                // comparing. For example, 2 and 90 give a Soll of 120, an Ist of 90 and a
                // difference of 30, shown green. A negative difference is shown orange, and zero
                // gets no colour class.
                double[] result = Project.GetSollIst(ProjectId);
                col2.InnerText = Utility.FormatTime((int)(result[0] * 60));
                col3.InnerText = Utility.FormatTime((int)result[1]);
                col4.InnerText = Utility.FormatTime((int)(result[0] * 60 - result[1]));
                if (result[0] * 60 - result[1] > 0)
                {
                    col4.Attributes["class"] = "col4 green";
                }
                else if (result[0] * 60 - result[1] < 0)
                {
                    col4.Attributes["class"] = "col4 orange";
                }
                else
                {
                    col4.Attributes["class"] = "col4";
                }
            }
            else
            {
                col2.InnerText = "";
                col3.InnerText = "";
                col4.InnerText = "";
            }
        }

        #region Spalten-Labeling

        private void Labelling()
        {
            this.col1.InnerText = CULabelling.getString("TotalLabel");
            this.toggleButton.Text = this.CULabelling.getString("AlleSubprojekteAnzeigenButton");
            this.SubprojectGridView.Columns[0].HeaderText = this.CULabelling.getString("SubProjectLabel");
            this.SubprojectGridView.Columns[1].HeaderText = this.CULabelling.getString("SollLabel");
            this.SubprojectGridView.Columns[2].HeaderText = this.CULabelling.getString("IstLabel");
            this.SubprojectGridView.Columns[3].HeaderText = this.CULabelling.getString("DifferenzLabel");
        }


        #endregion

        #region Events

        protected void SubprojectGridView_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                Literal NameLiteral = (Literal)e.Row.FindControl("NameLiteral");
                Literal SollLiteral = (Literal)e.Row.FindControl("SollLiteral");
                Literal IstLiteral = (Literal)e.Row.FindControl("IstLiteral");
                Literal DifferenzLiteral = (Literal)e.Row.FindControl("DifferenzLiteral");

                // durch Datenbindung wird die DataSetZeile der aktuellen Gridviewzeile als Liste angehängt
                DataRowView lvrv = (DataRowView)e.Row.DataItem;


                #region  Behandlung der numerischen Datenzellen
                // numerische Zellen werden gesondert formatiert.

                // Soll in Sekunden
                int Soll = DB.ToInt32(lvrv["expected_time"]) * 60;
                // Ist in Sekunden
                int Ist = DB.ToInt32(lvrv["ist"]);

                // Name
                String Name = DB.ToString(lvrv["sub_project_name"]);
                
                // Names over 20 characters are split into 20-character chunks, each encoded and
                // followed by <br/>. For example, a 45-character name gives count 2 and chunks
                // 0–19, 20–39 and 40–44.
                if (Name.Length > 20)
                {
                    int count = Name.Length / 20;
                    for (int i = 0; i <= count; i++)
                    {
                        if ((i * 20 + 20) > Name.Length)
                        {
                            NameLiteral.Text = NameLiteral.Text + HttpUtility.HtmlEncode(Name.Substring(i * 20)) + "<br/>";
                        }
                        else
                        {
                            NameLiteral.Text = NameLiteral.Text + HttpUtility.HtmlEncode(Name.Substring(i * 20, 20)) + "<br/>";
                        }
                    }
                }
                else
                {
                    NameLiteral.Text = HttpUtility.HtmlEncode(Name);
                }

                String _Soll = Utility.FormatTime(Soll);

                String _Ist = Utility.FormatTime(Ist);

                // expected_time is multiplied by 60 to match ist, so an expected_time of 3 and an
                // ist of 150 give Soll 180 and a difference of 30.
                String _Diff = Utility.FormatTime(Soll - Ist);

                SollLiteral.Text = _Soll;
                IstLiteral.Text = _Ist;
                DifferenzLiteral.Text = _Diff;
                // The difference cell (index 3) gets orange when Ist exceeds Soll and green when
                // it is under; equal values leave the class alone. += keeps the column's own
                // class.
                if(Ist > Soll)
                {
                    e.Row.Cells[3].CssClass += " orange";
                }
                else if (Ist < Soll)
                {
                    e.Row.Cells[3].CssClass += " green";
                }
                #endregion


            }
        }

        protected void toggleButton_Click(object sender, EventArgs e)
        {
            // "extend" means the short list is showing, so clicking loads the full list and flips
            // the argument to "reduce". Any other value returns to the short list and sets
            // "extend".
            if (this.toggleButton.CommandArgument == "extend")
            {
                this.toggleButton.CommandArgument = "reduce";
                this.toggleButton.Text = this.CULabelling.getString("ZuletztverwendeteSubprojekteLabel");
                InitGrid(false);
            }
            else
            {
                this.toggleButton.Text = this.CULabelling.getString("AlleSubprojekteAnzeigenButton");
                this.toggleButton.CommandArgument = "extend";
                InitGrid(true);
            }
        }
        #endregion
    }
}
