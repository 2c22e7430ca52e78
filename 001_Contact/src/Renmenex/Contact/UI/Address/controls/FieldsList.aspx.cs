/*
 * Lets an editor set, for one form, which fields of five panels are shown, obligatory, overwritten
 * and part of the mandatory area. Page_Load labels the five DataGrids from the language cookie. On
 * first load only, it copies FormID into txbFormID and binds; later postbacks take the form id
 * from that text box. LoadGrid fetches one DataSet per panel (numbers 1 to 5) and keeps it in a
 * field, because each grid's ItemDataBound handler passes that DataSet to fill, which sets the
 * row's controls from the matching row. Saving walks the grids back, sends one NL_UpdateFormField
 * call per row and then rebinds.
 */
using System;
using System.Web;
using System.Data;

//renmenex namespaces
using Renmenex.Contact;

using System.Web.UI.WebControls;
using Renmenex.Contact.UI;
using Renmenex.Labelling;
using Renmenex.Utility;
using System.Data.SqlClient;

namespace Renmenex.Contact.UI.Address.controls
{
    public class FieldsList : System.Web.UI.UserControl
    {
        #region Variables

        /// <summary>
        /// Label lookup built from MaskLanguage on every load; fill and BindOverwriteData need it
        /// to be set before any grid binds.
        /// </summary>
        protected Renmenex.Contact.Labelling LocRM;
        protected Formfield Formfield;
        /// <summary>
        /// The five panel DataSets are written by LoadGrid just before their grid binds and are
        /// read by fill by row index, so each must hold the rows its grid is bound to.
        /// </summary>
        protected DataSet DSInfo;
        protected DataSet DSPanel;
        protected DataSet DSPerson;
        protected DataSet DSContact;
        protected DataSet DSAddress;
        protected string MaskLanguage;
        /// <summary>
        /// Form id handed in by the hosting page; it is read only on first load, when it is copied
        /// into txbFormID.
        /// </summary>
        public string FormID;
        public string inpFormText;
        protected string inpText;

        protected System.Web.UI.WebControls.TextBox txbFormID;
        protected System.Web.UI.WebControls.Panel pnlPerson;
        protected System.Web.UI.WebControls.DataGrid dgdPerson;
        protected System.Web.UI.WebControls.Panel pnlAddress;
        protected System.Web.UI.WebControls.DataGrid dgdAddress;
        protected System.Web.UI.WebControls.Panel pnlContact;
        protected System.Web.UI.WebControls.DataGrid dgdContact;
        protected System.Web.UI.WebControls.Panel pnlInfo;
        protected System.Web.UI.WebControls.DataGrid dgdInfo;
        protected System.Web.UI.WebControls.Panel pnlPanel;
        protected System.Web.UI.WebControls.DataGrid dgdPanel;
        protected System.Web.UI.WebControls.Button butSave;
        protected System.Web.UI.WebControls.Button butClear;

        #endregion

        #region Controlmethoden

        protected void Page_Load(object sender, System.EventArgs e)
        {
            // The fallback language "0" stays when the MaskLang cookie is absent, because reading
            // Value of a missing request cookie throws and the empty catch swallows it.
            MaskLanguage = "0";

            try
            {
                MaskLanguage = Request.Cookies["MaskLang"].Value;
            }
            catch
            {
            }

            LocRM = new Renmenex.Contact.Labelling(MaskLanguage);
            this.Formfield = new Formfield();

            inpText = inpFormText;

            butSave.Text = LocRM.GetString("butSave");
            butClear.Text = LocRM.GetString("butClear");

            // Headers are set on every request, postbacks included, so each grid needs at least
            // five columns: description, visible, obligatory, overwrite and mandatory area.
            dgdPerson.Columns[0].HeaderText = LocRM.GetString("pnlPerson");
            dgdPerson.Columns[1].HeaderText = LocRM.GetString("dgdHeader1");
            dgdPerson.Columns[2].HeaderText = LocRM.GetString("dgdHeader2");
            dgdPerson.Columns[3].HeaderText = LocRM.GetString("OverwriteLabel");
            dgdPerson.Columns[4].HeaderText = LocRM.GetString("MandatoryAreaLabel", "Mandatory area");

            dgdAddress.Columns[0].HeaderText = LocRM.GetString("pnlAddress");
            dgdAddress.Columns[1].HeaderText = LocRM.GetString("dgdHeader1");
            dgdAddress.Columns[2].HeaderText = LocRM.GetString("dgdHeader2");
            dgdAddress.Columns[3].HeaderText = LocRM.GetString("OverwriteLabel");
            dgdAddress.Columns[4].HeaderText = LocRM.GetString("MandatoryAreaLabel", "Mandatory area");

            dgdContact.Columns[0].HeaderText = LocRM.GetString("pnlContact");
            dgdContact.Columns[1].HeaderText = LocRM.GetString("dgdHeader1");
            dgdContact.Columns[2].HeaderText = LocRM.GetString("dgdHeader2");
            dgdContact.Columns[3].HeaderText = LocRM.GetString("OverwriteLabel");
            dgdContact.Columns[4].HeaderText = LocRM.GetString("MandatoryAreaLabel", "Mandatory area");

            dgdInfo.Columns[0].HeaderText = LocRM.GetString("pnlInfo");
            dgdInfo.Columns[1].HeaderText = LocRM.GetString("dgdHeader1");
            dgdInfo.Columns[2].HeaderText = LocRM.GetString("dgdHeader2");
            dgdInfo.Columns[3].HeaderText = LocRM.GetString("OverwriteLabel");
            dgdInfo.Columns[4].HeaderText = LocRM.GetString("MandatoryAreaLabel", "Mandatory area");

            dgdPanel.Columns[0].HeaderText = LocRM.GetString("pnlPanel");
            dgdPanel.Columns[1].HeaderText = LocRM.GetString("dgdHeader1");
            dgdPanel.Columns[2].HeaderText = LocRM.GetString("dgdHeader2");
            dgdPanel.Columns[3].HeaderText = LocRM.GetString("OverwriteLabel");
            dgdPanel.Columns[4].HeaderText = LocRM.GetString("MandatoryAreaLabel", "Mandatory area");

            // On postback the id comes from txbFormID, so binding happens only here, after a save,
            // or on clear.
            if (!Page.IsPostBack)
            {
                txbFormID.Text = FormID;
                LoadGrid();
            }
        }

        #region Web Form Designer generated code

        override protected void OnInit(EventArgs e)
        {
            //
            // CODEGEN: This call is required by the ASP.NET Web Form Designer.
            //
            InitializeComponent();
            base.OnInit(e);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.dgdPerson.ItemDataBound += new DataGridItemEventHandler(this.PersonGrid_ItemDataBound);
            this.dgdAddress.ItemDataBound += new DataGridItemEventHandler(this.AddressGrid_ItemDataBound);
            this.dgdContact.ItemDataBound += new DataGridItemEventHandler(this.ContactGrid_ItemDataBound);
            this.dgdInfo.ItemDataBound += new DataGridItemEventHandler(this.InfoGrid_ItemDataBound);
            this.dgdPanel.ItemDataBound += new DataGridItemEventHandler(this.PanelGrid_ItemDataBound);

        }
        #endregion

        #endregion

        #region Listmethoden

        private void LoadGrid()
        {
            // Each DataSet is stored before DataBind because DataBind raises ItemDataBound, whose
            // handler reads that field. Convert.ToInt32 throws if txbFormID is empty or not a
            // number.
            DSPerson = Formfield.SelectPanelFields(Convert.ToInt32(txbFormID.Text), 1);
            dgdPerson.DataSource = DSPerson;
            dgdPerson.DataBind();

            DSAddress = Formfield.SelectPanelFields(Convert.ToInt32(txbFormID.Text), 2);
            dgdAddress.DataSource = DSAddress;
            dgdAddress.DataBind();


            DSContact = Formfield.SelectPanelFields(Convert.ToInt32(txbFormID.Text), 3);
            dgdContact.DataSource = DSContact;
            dgdContact.DataBind();

            DSInfo = Formfield.SelectPanelFields(Convert.ToInt32(txbFormID.Text), 4);
            dgdInfo.DataSource = DSInfo;
            dgdInfo.DataBind();

            DSPanel = Formfield.SelectPanelFields(Convert.ToInt32(txbFormID.Text), 5);
            dgdPanel.DataSource = DSPanel;
            dgdPanel.DataBind();


        }

        /// <summary>
        /// The five handlers differ only in the DataSet and the panel number, which is the suffix
        /// of the per-panel control ids, e.g. "ckbField3" in the contact grid.
        /// </summary>
        private void PersonGrid_ItemDataBound(object sender, DataGridItemEventArgs e)
        {
            fill(e, DSPerson, "1");
        }
        private void AddressGrid_ItemDataBound(object sender, DataGridItemEventArgs e)
        {
            fill(e, DSAddress, "2");
        }
        private void ContactGrid_ItemDataBound(object sender, DataGridItemEventArgs e)
        {
            fill(e, DSContact, "3");
        }
        private void InfoGrid_ItemDataBound(object sender, DataGridItemEventArgs e)
        {
            fill(e, DSInfo, "4");
        }
        private void PanelGrid_ItemDataBound(object sender, DataGridItemEventArgs e)
        {
            fill(e, DSPanel, "5");
        }
        private void fill(DataGridItemEventArgs e, DataSet DSFormField, string panel)
        {
            // Header, footer and separator rows carry no data and are skipped. Rows are matched to
            // Tables[0] by ItemIndex, so grid rows and table rows must line up one to one.
            if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
            {
                // label the description column
                e.Item.Cells[0].Text = LocRM.GetString(e.Item.Cells[0].Text);

                // check the visible field
                CheckBox visible = (CheckBox)e.Item.FindControl("ckbField" + panel);
                // The (bool) casts throw if a column holds DBNull; "enabled" decides whether the
                // editor may change visibility at all.
                visible.Checked = (bool)DSFormField.Tables[0].Rows[e.Item.ItemIndex]["visible"];
                visible.Enabled = (bool)DSFormField.Tables[0].Rows[e.Item.ItemIndex]["enabled"];

                // check the mandatory area field
                visible = (CheckBox)e.Item.FindControl("ckbMandatoryField");
                // Only some grids contain the mandatory-area checkbox; where it is missing,
                // nothing is set for it.
                if (visible != null)
                {
                    visible.Checked = (bool)DSFormField.Tables[0].Rows[e.Item.ItemIndex]["mandatory_area"];
                }

                // check the obligatory field
                visible = (CheckBox)e.Item.FindControl("ckbObligatory" + panel);
                visible.Checked = (bool)DSFormField.Tables[0].Rows[e.Item.ItemIndex]["obligatory"];
                // The obligatory box can be edited only when visible, enabled and
                // enabled_obligatory are all true. With visible true, enabled true and
                // enabled_obligatory false, the box is disabled but still shows the stored
                // obligatory value.
                if ((bool)DSFormField.Tables[0].Rows[e.Item.ItemIndex]["visible"] && (bool)DSFormField.Tables[0].Rows[e.Item.ItemIndex]["enabled"])
                {
                    if ((bool)DSFormField.Tables[0].Rows[e.Item.ItemIndex]["enabled_obligatory"])
                    {
                        visible.Enabled = true;
                    }
                    else
                    {
                        visible.Enabled = false;
                    }
                }
                else
                {
                    visible.Enabled = false;
                }
                // check the overwrite field
                Object favOverWrite;
                int? OverWrite;

                favOverWrite = DSFormField.Tables[0].Rows[e.Item.ItemIndex]["overwrite"];

                // DBNull or null maps to 0; otherwise the text goes through Utility.ToInt32 with 0
                // as its second argument. OverWrite is always assigned here, so .Value cannot
                // fail.
                OverWrite = !(Convert.IsDBNull(favOverWrite) || favOverWrite == null)
                                  ? Utility.ToInt32(favOverWrite.ToString(), 0)
                                  : 0;

                BindOverwriteData(e.Item, panel, OverWrite.Value);
            }
        }

        /// <summary>
        /// Refills the overwrite dropdown of one row and selects the stored mode.
        /// </summary>
        private void BindOverwriteData(DataGridItem grdItem, string panel, int val)
        {
            if (grdItem.ItemType == ListItemType.Item || grdItem.ItemType == ListItemType.AlternatingItem)
            {
                DropDownList objDdl = (DropDownList)grdItem.FindControl("drpOverWrite" + panel);

                if (objDdl != null)
                {
                    // Clearing first keeps the options from doubling when the same item is bound
                    // again.
                    objDdl.Items.Clear();

                    objDdl.Items.Add(new ListItem(LocRM.GetString("NotLabel"),"0"));
                    objDdl.Items.Add(new ListItem(LocRM.GetString("EmptyLabel"), "1")); //Overwrites only empty values
                    objDdl.Items.Add(new ListItem(LocRM.GetString("AlwaysLabel"), "2"));

                    // Values outside 0 to 2 match no item, so none is marked and the list shows
                    // its first entry, value "0".
                    ListItem objListItem = objDdl.Items.FindByValue(val.ToString());

                    if (objListItem != null)
                        objListItem.Selected = true; //Set selected item

                }
            }
        }
        #endregion

        #region Utility
        #endregion

        #region Controlevents

        /// <summary>
        /// Panels are saved in order 1 to 5, each row in its own call. LoadGrid then rereads the
        /// database, so the grids show the stored values and refreshed enabled states.
        /// </summary>
        protected void butSave_Click(object sender, System.EventArgs e)
        {
            saveBox(dgdPerson, "1");
            saveBox(dgdAddress, "2");
            saveBox(dgdContact, "3");
            saveBox(dgdInfo, "4");
            saveBox(dgdPanel, "5");

            LoadGrid();
        }

        private void saveBox(DataGrid grid, string panel)
        {
            CheckBox visibleField;
            CheckBox obligatoryField;
            DropDownList overwriteDdl;
            CheckBox mandatoryAreaField;

            bool fieldValue1;
            bool fieldValue2;

            // DataKeys[i] holds the key of grid item i, so one loop index serves both collections.
            for (int i = 0; i < grid.Items.Count; i++)
            {
                if (grid.Items[i].ItemType == ListItemType.Item || grid.Items[i].ItemType == ListItemType.AlternatingItem)
                {
                    visibleField = (CheckBox)grid.Items[i].Cells[1].FindControl("ckbField" + panel);
                    obligatoryField = (CheckBox)grid.Items[i].Cells[2].FindControl("ckbObligatory" + panel);
                    overwriteDdl = (DropDownList)grid.Items[i].Cells[1].FindControl("drpOverWrite" + panel);
                    mandatoryAreaField = (CheckBox)grid.Items[i].Cells[4].FindControl("ckbMandatoryField");

                    // This default is used when the row has no mandatory-area checkbox.
                    bool mandatoryArea = true; //Set automatically in panels for preference data
                    if (mandatoryAreaField != null)
                    {
                        mandatoryArea = mandatoryAreaField.Checked;
                    }

                    fieldValue1 = visibleField.Checked;
                    fieldValue2 = obligatoryField.Checked;

                    // An invisible field cannot stay obligatory: with visible unchecked,
                    // fieldValue2 takes that false value. So visible off and obligatory on is
                    // saved as 0 and 0.
                    if (!fieldValue1)
                        fieldValue2 = visibleField.Checked;

                    try
                    {
                        string sql = @"NL_UpdateFormField";
                        SqlParameter[] sParam = new SqlParameter[6];
                        sParam[0] = new SqlParameter("@formfield_id", Convert.ToInt32(grid.DataKeys[i]));
                        sParam[1] = new SqlParameter("@form_id", Convert.ToInt32(txbFormID.Text));
                        // Convert.ToInt16 turns each flag into 1 or 0; overwrite is sent as the
                        // selected value text "0", "1" or "2".
                        sParam[2] = new SqlParameter("@fieldValue1", Convert.ToInt16(fieldValue1));
                        sParam[3] = new SqlParameter("@fieldValue2", Convert.ToInt16(fieldValue2));
                        sParam[4] = new SqlParameter("@overwrite", overwriteDdl.SelectedValue);
                        sParam[5] = new SqlParameter("@mandatory_area", Convert.ToInt16(mandatoryArea));
                        // A failed update stops the save and the error is passed on; rows
                        // already updated stay saved.
                        int rowsaffected = DB.Execute(sql, sParam);
                    }
                    catch
                    {
                        throw;
                    }

                }
            }
        }


        /// <summary>
        /// Rereads the stored settings for the form in txbFormID, which drops any unsaved checkbox
        /// and dropdown changes.
        /// </summary>
        protected void butClear_Click(object sender, System.EventArgs e)
        {
            LoadGrid();
        }

        #endregion
    }
}
