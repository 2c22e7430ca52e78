/*
 * Lists the services of one main project in a GridView and lets project managers edit a row in
 * place or add a new one. The project id lives in ViewState, so it survives postbacks, and each
 * change to it or to the edit state rebinds the grid through InitGrid. Row commands carry the row
 * index as their argument. EditCommand and CancelCommand only move EditIndex, while SaveCommand
 * reads the edit row's controls, updates or inserts, and then raises ProjectServiceSaved.
 * DLGrid_RowDataBound renders other rows as text and fills the controls of the edit row.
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

namespace Renmenex.Reporting.UI.tool.Reporting.controls
{
    public partial class ProjectServiceForm : System.Web.UI.UserControl
    {
        protected Renmenex.Labelling.Labelling CULabelling;

        /// <summary>
        /// Returns "0" until a value is set, and "0" is what Page_Load treats as no project.
        /// </summary>
        public string Mainproject_id
        {
            get
            {
                if (ViewState["pid"] != null)
                    return ViewState["pid"].ToString();
                else
                    return "0";
            }
            // Setting the id rebinds the grid at once, so the host page needs no further call to
            // show the new project's services.
            set
            {
                ViewState.Add("pid", value);
                InitGrid(false);
            }
        }

        protected int MaskLanguage;

        public event Delegates.ActionEventHandler ProjectServiceSaved;

        protected void Page_Load(object sender, System.EventArgs e)
        {

            try
            {
                MaskLanguage = Identity.UILanguageId;
            }
            catch
            {
            }

            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

            if (!IsPostBack)
            {
                // On the first request the grid is bound only when a project id was set before the
                // load, for example by the host page.
                if (Mainproject_id != "0")
                {
                    InitGrid(false);
                }
                Labelling();
                InitSecurity();
            }
        }
        /// <summary>
        /// Users rejected by Utility.IsProjectManager get the grid and the new button disabled.
        /// This check runs only on the first request.
        /// </summary>
        private void InitSecurity()
        {
            // security: read only users stop here
            if (!Utility.IsProjectManager(Utility.GetIntranetUser(this.Page))) {
                Utility.DisableControl(this.DLGrid);
                Utility.DisableControl(this.NewDLButton);
            }
        }

        private void Labelling()
        {
            //Set Labels or Buttons
            NewDLButton.Text = CULabelling.getString("NewServiceButton");
            DLGrid.Columns[0].HeaderText = CULabelling.getString("NotationLabel");
            DLGrid.Columns[1].HeaderText = CULabelling.getString("KostenLabel");
            DLGrid.Columns[2].HeaderText = CULabelling.getString("ActiveLabel");
            TitleLabel.InnerText = CULabelling.getString("DienstleistungenLabel");
        }

        /// <summary>
        /// With insert true, the last row returned by Project.GetServices is put into edit mode, so
        /// that row is the one the user fills in. DataKeyNames makes hourly_rate_id the key that
        /// SaveCommand reads back.
        /// </summary>
        private void InitGrid(bool insert)
        {
            DataSet ds = Project.GetServices(Mainproject_id, insert);
            DLGrid.DataKeyNames = new string[] { "hourly_rate_id" };
            if (insert)
            {
                DLGrid.EditIndex = ds.Tables[0].Rows.Count - 1;
            }
            DLGrid.DataSource = ds;
            DLGrid.DataBind();
        }

        protected void EditCommand(object sender, CommandEventArgs e)
        {
            // CommandArgument holds the row index that DLGrid_RowDataBound put on the edit button.
            DLGrid.EditIndex = int.Parse(e.CommandArgument.ToString());
            InitGrid(false);
        }

        protected void CancelCommand(object sender, CommandEventArgs e)
        {
            DLGrid.EditIndex = -1;
            InitGrid(false);
        }

        protected void SaveCommand(object sender, CommandEventArgs e)
        {
            // The row is also selected so SelectedDataKey yields its hourly_rate_id. An empty key
            // means the row has no stored rate yet, and it is inserted under Mainproject_id;
            // otherwise it is updated. Both calls stamp the current time and the user's contact
            // id.
            GridViewRow currgvrow = DLGrid.Rows[int.Parse(e.CommandArgument.ToString())];
            DLGrid.SelectedIndex = int.Parse(e.CommandArgument.ToString());
            DropDownList Bezeichnung = (DropDownList)currgvrow.FindControl("BezeichnungDDL");
            TextBox Kosten = (TextBox)currgvrow.FindControl("KostenTextBox");
            CheckBox Aktiv = (CheckBox)currgvrow.FindControl("AktivCheckBox");
            if (DLGrid.SelectedDataKey[0].ToString() != "")
            {
                Service.Update(DLGrid.SelectedDataKey[0], Bezeichnung.SelectedValue, Kosten.Text, Aktiv.Checked, System.DateTime.Now, Identity.ContactId);
            }
            else
            {
                Service.Insert(Bezeichnung.SelectedValue, Kosten.Text, Aktiv.Checked, Mainproject_id, System.DateTime.Now, Identity.ContactId);
            }
            // Leaves edit mode and rebinds before notifying the host page, so the grid already
            // shows the saved values.
            DLGrid.EditIndex = -1;
            InitGrid(false);
            ProjectServiceSaved(null, null);
        }
        protected void DLGrid_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                DataRowView dtrow = (DataRowView)e.Row.DataItem;
                // Rows other than the edit row get read-only text and an edit button, and the edit
                // row gets input controls.
                if (e.Row.RowIndex != DLGrid.EditIndex)
                {
                    Literal Bezeichnung = (Literal)e.Row.FindControl("Bezeichnung");
                    Literal Kosten = (Literal)e.Row.FindControl("Kosten");
                    Literal Aktiv = (Literal)e.Row.FindControl("Aktiv");
                    ImageButton Edit = (ImageButton)e.Row.FindControl("editbutton");
                    Edit.AlternateText = CULabelling.getString("EditEntryButton");
                    string BezeichnungString = DB.ToString(dtrow["service_name"]);
                    // Names longer than 20 characters are cut into 20-character pieces, each
                    // followed by <br/>. For a 45-character name tlp is 2, giving characters 0–19,
                    // then 20–39, and finally the last 5 from index 40.
                    if (BezeichnungString.Length > 20)
                    {
                        int tlp = BezeichnungString.Length / 20;
                        for (int i = 0; i <= tlp; ++i)
                        {
                            if (i * 20 + 20 > BezeichnungString.Length)
                            {
                                Bezeichnung.Text += BezeichnungString.Substring(i * 20) + "<br/>";
                            }
                            else
                            {
                                Bezeichnung.Text += BezeichnungString.Substring(i * 20, 20) + "<br/>";
                            }
                        }
                    }
                    else
                    {
                        Bezeichnung.Text = BezeichnungString;
                    }
                    // Rates are shown with group separators and two decimals, for example 1234.5
                    // as 1,234.50 under a culture that uses those separators.
                    Kosten.Text = DB.ToDouble(dtrow["rate"]).ToString("#,##0.00");
                    if (DB.ToBoolean(dtrow["active"]))
                    {
                        Aktiv.Text = CULabelling.getString("YesLabel");
                    }
                    else
                    {
                        Aktiv.Text = CULabelling.getString("NoLabel");
                    }
                    Edit.CommandArgument = e.Row.RowIndex.ToString();
                }
                else
                {
                    e.Row.CssClass = "edit";
                    DropDownList Bezeichnung = (DropDownList)e.Row.FindControl("BezeichnungDDL");
                    Utility.SetFocus(Bezeichnung);
                    TextBox Kosten = (TextBox)e.Row.FindControl("KostenTextBox");
                    CheckBox Aktiv = (CheckBox)e.Row.FindControl("AktivCheckBox");
                    ImageButton Save = (ImageButton)e.Row.FindControl("savebutton");
                    Save.AlternateText = CULabelling.getString("SaveEntryButton");
                    // The dropdown is filled before SelectedValue is set, so the stored
                    // fk_service_type_id can be matched to an item.
                    Service.FillServiceDropDown(ref Bezeichnung);
                    Bezeichnung.SelectedValue = DB.ToString(dtrow["fk_service_type_id"]);
                    Kosten.Text = DB.ToDouble(dtrow["rate"]).ToString("#,##0.00");
                    Aktiv.Checked = DB.ToBoolean(dtrow["active"]);
                    Save.CommandArgument = e.Row.RowIndex.ToString();
                }
            }
        }
        /// <summary>
        /// Rebinds in insert mode, which puts the last returned row into edit mode.
        /// </summary>
        protected void NewDLButton_Click(object sender, EventArgs e)
        {
            InitGrid(true);
        }
    }
}
