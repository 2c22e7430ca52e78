/*
 * Lists the subprojects of one main project in a GridView and lets project managers edit, add and
 * copy them inline. Every change of state goes through InitGrid, which reloads the rows from
 * Project.GetSubprojects, optionally appends a blank or copied row, sets EditIndex to the row to
 * edit and rebinds. RowDataBound then fills either read-only literals or edit controls, depending
 * on whether a row's index equals EditIndex. The command handlers only set EditIndex or pass
 * insert and copy arguments before calling InitGrid again, and SaveCommand writes the edit row
 * back with SubProject.Insert or Update. The main project id is kept in view state, and setting it
 * rebinds the grid.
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
using AjaxControlToolkit;

namespace Renmenex.Reporting.UI.tool.Reporting.controls
{
    public partial class SubProjectForm : System.Web.UI.UserControl
    {

        #region Attribute
        /// <summary>
        /// Created on every request in Page_Load, because RowDataBound reads labels from it during
        /// each rebind triggered by the event handlers.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling = null;
        /// <summary>
        /// UI language id; it stays 0 when reading Identity.UILanguageId throws.
        /// </summary>
        protected int MaskLanguage = 0;
        #endregion

        #region Properties

        /// <summary>
        /// Reads "0" until an id has been stored; setting it rebinds the grid in read mode at once.
        /// </summary>
        public String Mainproject_id
        {
            get
            {
                if (this.ViewState["pid"] != null)
                    return this.ViewState["pid"].ToString();
                else
                    return "0";
            }
            set
            {
                this.ViewState.Add("pid", value);
                InitGrid(false, -1);
            }
        }

        #endregion

        #region Page_Load

        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {
                // Any exception leaves MaskLanguage at 0, and the page continues with that
                // language id.
                MaskLanguage = Identity.UILanguageId;
            }
            catch
            {
            }
            this.CULabelling = new Renmenex.Labelling.Labelling(this.MaskLanguage);	
            // Labels, the first binding and the security settings run only on the first request.
            // Postbacks rely on view state for headers, grid rows and disabled controls.
            if (!IsPostBack)
            {
                Labelling();
                // "0" means no main project has been set yet, so the grid stays unbound.
                if (Mainproject_id != "0")
                {
                    InitGrid(false, -1);
                }
                InitSecurity();
            }
        }
        #endregion

        #region Security

        private void InitSecurity()
        {
            // Users who are not project managers get a disabled grid and New button.
            if (!Utility.IsProjectManager(Utility.GetIntranetUser(this.Page)))
            {
                Utility.DisableControl(this.SubprojectGrid);
                Utility.DisableControl(this.NewSubProject);
            }
        }

        #endregion

        #region Spalten-Labeling

        private void Labelling()
        {
            this.NewSubProject.Text = this.CULabelling.getString("NewSubProjectButton");
            this.TitleLabel.InnerText = this.CULabelling.getString("SubprojekteLabel");
            // Each header stacks two labels with a line break, matching the two values shown per
            // cell in RowDataBound. Column indexes 0 to 4 must stay in step with the grid's column
            // order in the markup.
            this.SubprojectGrid.Columns[0].HeaderText = this.CULabelling.getString("SubProjectLabel") + "<br/>" + this.CULabelling.getString("DescriptionLabel");
            this.SubprojectGrid.Columns[1].HeaderText = this.CULabelling.getString("BeginnLabel") + "<br/>" + this.CULabelling.getString("EndeLabel");
            this.SubprojectGrid.Columns[2].HeaderText = this.CULabelling.getString("ZuständigLabel") + "<br/>" + this.CULabelling.getString("DienstleistungLabel");
            // This header is fixed text rather than a label lookup.
            this.SubprojectGrid.Columns[3].HeaderText = "Sta<br/>Ver";
            this.SubprojectGrid.Columns[4].HeaderText = this.CULabelling.getString("SollLabel") + "<br/>" + this.CULabelling.getString("IstLabel");
        }


        #endregion

        #region InitGrid

        /// <summary>
        /// insert asks GetSubprojects for an appended empty row, and a copy_id above -1 appends a
        /// copy of the row with that sub_project_id. Either path puts EditIndex on the last row;
        /// with neither, EditIndex keeps whatever the caller set.
        /// </summary>
        private void InitGrid(bool insert, int copy_id)
        {
            // Daten aus der Datenbank holen
            DataSet ds = Project.GetSubprojects(Mainproject_id, insert);
            // This key name lets SaveCommand and CopyCommand read sub_project_id from the grid's
            // data keys by row position.
            SubprojectGrid.DataKeyNames = new string[] { "sub_project_id" };

            // Sobald Insert = true, wird eine neue Zeile in der DataTable hinzugefügt
            // Diese ist dann Editierbar, daher wird die Grid.Editindex automatisch auf die letzte Zeile gesetzt
            if (insert == true)
            {
                // For example, three subprojects plus the appended blank row give four rows, so
                // EditIndex becomes 3.
                SubprojectGrid.EditIndex = ds.Tables[0].Rows.Count - 1;
            }

            // Es wird in der Datatable nach der copy_id (CommandArgument) gesucht
            if (copy_id > -1)
            {
                // Kopierte Zeile wird selektiert
                DataRow[] row = ds.Tables[0].Select("sub_project_id=" + copy_id);
                // An id that is not in the table adds nothing and leaves EditIndex unchanged.
                if (row.Length > 0)
                {
                    // Neue Zeile kreieren
                    DataRow new_row = ds.Tables[0].NewRow();

                    #region Zeile mit Daten der kopierten Zeile füllen
                    // Only these columns are copied; name, description, state, IST and the key
                    // stay empty. Because the copy's data key is empty, SaveCommand inserts it as
                    // a new subproject.
                    new_row["fk_main_project_id"] = row[0]["fk_main_project_id"];
                    new_row["fk_responsibility_typ_id"] = row[0]["fk_responsibility_typ_id"];
                    new_row["expected_time"] = row[0]["expected_time"];
                    new_row["startdate"] = row[0]["startdate"];
                    new_row["enddate"] = row[0]["enddate"];
                    new_row["fk_cu_contact_id"] = row[0]["fk_cu_contact_id"];
                    new_row["default_profitability_type_id"] = row[0]["default_profitability_type_id"];
                    new_row["default_servicetype_id"] = row[0]["default_servicetype_id"];
                    new_row["profitability_name"] = row[0]["profitability_name"];
                    new_row["username"] = row[0]["username"];
                    #endregion

                    // Zeile in die Datatable hinzufügen
                    ds.Tables[0].Rows.Add(new_row);
                    // The copy is appended last and becomes the edit row, for example index 4
                    // after four loaded rows.
                    SubprojectGrid.EditIndex = ds.Tables[0].Rows.Count - 1;
                }
            }
            SubprojectGrid.DataSource = ds;
            // EditIndex must already be set here, because RowDataBound compares each row index
            // with it during this bind.
            SubprojectGrid.DataBind();

        }


        #endregion

        #region Events

        /// <summary>
        /// Each data row takes one of two paths. Rows other than EditIndex get read-only literals
        /// and Edit/Copy buttons; the row at EditIndex gets text boxes, drop-downs, calendars and
        /// Save/Cancel buttons.
        /// </summary>
        protected void SubprojectGrid_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            // Rows, die einen DataRow-Type und nicht die Editindex-Nummer besitzen
            // Labels eingefügt und Buttons ihre EventHandler hinzugefügt
            if (e.Row.RowType == DataControlRowType.DataRow && e.Row.RowIndex != SubprojectGrid.EditIndex)
            {
                // durch Datenbindung wird die DataSetZeile der aktuellen Gridviewzeile als Liste angehängt
                DataRowView lvrv = (DataRowView)e.Row.DataItem;

                #region Zuweisung der Labels

                Literal NameLiteral = (Literal)e.Row.FindControl("NameLiteral");
                Literal DescriptionLiteral = (Literal)e.Row.FindControl("DescriptionLiteral");
                Literal ZuständigLiteral = (Literal)e.Row.FindControl("ZuständigLiteral");
                Literal BeginnLiteral = (Literal)e.Row.FindControl("BeginnLiteral");
                Literal EndeLiteral = (Literal)e.Row.FindControl("EndeLiteral");
                Literal VerrechnungLiteral = (Literal)e.Row.FindControl("VerrechnungLiteral");
                Literal SollLiteral = (Literal)e.Row.FindControl("SollLiteral");
                Literal IstLiteral = (Literal)e.Row.FindControl("IstLiteral");
                Literal StatusLiteral = (Literal)e.Row.FindControl("StatusLiteral");
                Literal DienstleistungLiteral = (Literal)e.Row.FindControl("DienstleistungLiteral");
                #endregion
                // Free text is HTML-encoded before it goes into literals; dates go through
                // DB.DateToShort without encoding.
                NameLiteral.Text = HttpUtility.HtmlEncode(DB.ToString(lvrv["sub_project_name"]));
                BeginnLiteral.Text = DB.DateToShort(lvrv["startdate"]);
                EndeLiteral.Text = DB.DateToShort(lvrv["enddate"]);
                SollLiteral.Text = HttpUtility.HtmlEncode(DB.ToString(lvrv["expected_time"]));
                DescriptionLiteral.Text = HttpUtility.HtmlEncode(DB.ToString(lvrv["description"])); 
                DienstleistungLiteral.Text = HttpUtility.HtmlEncode(DB.ToString(lvrv["service_name"]));

                // Only the first letter of the billing type name is shown, upper-cased, so
                // "hourly" shows "H". An empty name leaves the literal untouched.
                if (DB.ToString(lvrv["profitability_name"]).Length > 0) VerrechnungLiteral.Text = HttpUtility.HtmlEncode(DB.ToString(lvrv["profitability_name"]).Substring(0,1).ToUpper());
                // State id "0" shows "I"; any other value, including a missing one, shows "A".
                if (DB.ToString(lvrv["project_state_type_id"]) == "0")
                {
                    StatusLiteral.Text = "I";
                }
                else
                {
                    StatusLiteral.Text = "A";
                }
                ZuständigLiteral.Text = HttpUtility.HtmlEncode(DB.ToString(lvrv["username"]));
                // IST is converted to an integer before Utility.FormatTime formats it.
                IstLiteral.Text = Utility.FormatTime(DB.ToInt32(lvrv["IST"]));


                // Buttons

                ImageButton editButton = (ImageButton)e.Row.FindControl("EditButton");
                ImageButton copyButton = (ImageButton)e.Row.FindControl("CopyButton");



                // The row index placed in CommandArgument is what EditCommand uses as EditIndex
                // and what CopyCommand uses to look up the row's data key.
                editButton.AlternateText = CULabelling.getString("EditEntryButton");
                copyButton.AlternateText = CULabelling.getString("CopyEntryButton");

                // des RowIndex wird bei den Commands als Argument hinterlegt
                editButton.CommandArgument = copyButton.CommandArgument = e.Row.RowIndex.ToString();

            }


            // Sobald die Editindex-Nummer der aktuellen Row übereinstimmt
            // Textfelder für den Benutzer sichtbar+editierbar machen
            if (e.Row.RowType == DataControlRowType.DataRow && e.Row.RowIndex == SubprojectGrid.EditIndex)
            {
                // CSS-Klasse Edit
                e.Row.CssClass = "edit";
                // durch Datenbindung wird die DataSetZeile der aktuellen Gridviewzeile als Liste angehängt
                DataRowView lvrv = (DataRowView)e.Row.DataItem;
                
                // Textboxen
                #region Zuweisung der Textboxen

                TextBox NameTextBox = (TextBox)e.Row.FindControl("NameTextBox");
                TextBox DescriptionTextBox = (TextBox)e.Row.FindControl("DescriptionTextBox");
                TextBox BeginnTextBox = (TextBox)e.Row.FindControl("BeginnTextBox");
                TextBox EndeTextBox = (TextBox)e.Row.FindControl("EndeTextBox");               
                TextBox SollTextBox = (TextBox)e.Row.FindControl("SollTextBox");
                TextBox IstTextBox = (TextBox)e.Row.FindControl("IstTextBox");
	
	            // Watermarks show label text in the name and description boxes, and a fixed date
	            // pattern in both date boxes, while they are empty.
	            TextBoxWatermarkExtender NameTextBoxWatermark = (TextBoxWatermarkExtender)e.Row.FindControl("NameTextBoxWatermark");
                TextBoxWatermarkExtender DescriptionTextBoxWatermark = (TextBoxWatermarkExtender)e.Row.FindControl("DescriptionTextBoxWatermark");
                TextBoxWatermarkExtender BeginnTextBoxWatermark = (TextBoxWatermarkExtender)e.Row.FindControl("BeginnTextBoxWatermark");
                TextBoxWatermarkExtender EndeTextBoxWatermark = (TextBoxWatermarkExtender)e.Row.FindControl("EndeTextBoxWatermark");

                NameTextBoxWatermark.WatermarkText = CULabelling.getString("SubProjectLabel");
                DescriptionTextBoxWatermark.WatermarkText = CULabelling.getString("DescriptionLabel");
                BeginnTextBoxWatermark.WatermarkText = "00.00.0000";
                EndeTextBoxWatermark.WatermarkText = "00.00.0000";
                
                // DropDowns
                DropDownList ZuständigDDL = (DropDownList)e.Row.FindControl("ZuständigDDL");
                DropDownList DienstleistungDDL = (DropDownList)e.Row.FindControl("DienstleistungDDL");
                // Nur zur Anzeige vorhanden.
                TextBox StatusTextBox = (TextBox)e.Row.FindControl("StatusTextBox");

                // DropDownList Verrechnung wird per Code mit INT-Werten erstellt.
                DropDownList VerrechnungDDL = (DropDownList)e.Row.FindControl("VerrechnungDDL");

                #endregion

                // Focus werden auf die Texboxbeschreibung gesetzt und Werte vom DataSet in die Textboxen hinzugefügt
                Utility.SetFocus(NameTextBox);
                // Edit boxes get raw, unencoded values, since a TextBox encodes its own text when
                // it renders.
                NameTextBox.Text = DB.ToString(lvrv["sub_project_name"]);
                BeginnTextBox.Text = DB.DateToShort(lvrv["startdate"]);
                EndeTextBox.Text = DB.DateToShort(lvrv["enddate"]);

                SollTextBox.Text = DB.ToString(lvrv["expected_time"]);
                DescriptionTextBox.Text = DB.ToString(lvrv["description"]);
                
                IstTextBox.Text = Utility.FormatTime(DB.ToInt32(lvrv["IST"]));
                // The status text is a label lookup built from the state id, so state 1 reads
                // "ProjectStatus1Label". SaveCommand finds this box but passes no status to Insert
                // or Update.
                StatusTextBox.Text = this.CULabelling.getString("ProjectStatus" + DB.ToString(lvrv["project_state_type_id"]) + "Label");


                //Wertebelegung der grid-Dropdownlists
                Report.FillReportProfitabilityDropDown(ref VerrechnungDDL);
                // The blank first item is inserted after filling, giving rows without a billing
                // type an empty choice. SaveCommand then passes an empty SelectedValue.
                VerrechnungDDL.Items.Insert(0, new ListItem("",""));
                #region Grid-datepicker

                // Both calendar extenders call the client function hidedropdowns with the grid's
                // client id, passing 'hidden' when a calendar opens and 'visible' when it closes.
                CalendarExtender ModalCalendarExtender = (CalendarExtender)e.Row.FindControl("ModalCalendarExtender");
                CalendarExtender CalendarExtender1 = (CalendarExtender)e.Row.FindControl("CalendarExtender1");

                //Method on dropdownlist & textbox
                ModalCalendarExtender.OnClientShown = CalendarExtender1.OnClientShown = "function(){hidedropdowns('" + this.SubprojectGrid.ClientID + "', 'hidden');}";
                ModalCalendarExtender.OnClientHidden = CalendarExtender1.OnClientHidden = "function(){hidedropdowns('" + this.SubprojectGrid.ClientID + "', 'visible');}";
                #endregion

                // Datenbankabfrage und Wertebelegungen der grid-Dropdownlists
                CU_Contact.FillCU_ContactDropDown(ref ZuständigDDL,null);
                // Int32.Parse expects Mainproject_id to hold an integer string; the service list
                // is filtered by the main project.
                Project.FillServiceDropDown(ref DienstleistungDDL, Int32.Parse(Mainproject_id));
                // Each list is selected only after it is filled, using the row's stored ids for
                // billing type, responsible contact and service.
                Utility.SetDropDownSelection(ref VerrechnungDDL, DB.ToString(lvrv["default_profitability_type_id"]), 0);
                Utility.SetDropDownSelection(ref ZuständigDDL, DB.ToString(lvrv["fk_cu_contact_id"]), 0);
                Utility.SetDropDownSelection(ref DienstleistungDDL, DB.ToString(lvrv["default_servicetype_id"]), 0);
                
                // Speichern und Abbrechen-Button aus der Row auslesen
                ImageButton cancelButton = (ImageButton)e.Row.FindControl("CancelButton");
                ImageButton saveButton = (ImageButton)e.Row.FindControl("SaveButton");
                saveButton.AlternateText = CULabelling.getString("SaveEntryButton");
                cancelButton.AlternateText = CULabelling.getString("CancelButton");
                // Save and Cancel carry the row index like Edit and Copy; SaveCommand reads it
                // back to find the row.
                cancelButton.CommandArgument = saveButton.CommandArgument = e.Row.RowIndex.ToString();

                // Validierung Datumsangaben
                BeginnTextBox.Attributes.Add("onblur", "validatedate('" + BeginnTextBox.ClientID + "', '" + EndeTextBox.ClientID + "')");
                // Both date boxes run the same client check on blur, passing the ids of the begin
                // and end boxes.
                EndeTextBox.Attributes.Add("onblur", "validatedate('" + BeginnTextBox.ClientID + "', '" + EndeTextBox.ClientID + "')");

            }
        }

        /// <summary>
        /// Rebinds with an appended blank row in edit mode; unsaved changes in another edit row are
        /// discarded.
        /// </summary>
        protected void NewSubProject_Click(object sender, EventArgs e)
        {
            // neue Row wird in das Grid geladen
            InitGrid(true, -1);
        }

        protected void CancelCommand(object sender, CommandEventArgs e)
        {
            // Resetting EditIndex before rebinding returns all rows to read mode. An appended
            // blank or copied row disappears, because the reload does not include it.
            SubprojectGrid.EditIndex = -1;
            InitGrid(false, -1);
        }

        protected void SaveCommand(object sender, CommandEventArgs e)
        {
            // When validation fails nothing is saved and the grid is not rebound, so the edit row
            // keeps what was typed.
            if (Page.IsValid)
            {
                int rowIndex = 0;

                ImageButton btn = (ImageButton)sender;

                // The button's CommandArgument holds the grid row index set in RowDataBound.
                GridViewRow row = SubprojectGrid.Rows[int.Parse(btn.CommandArgument)];

                // Gridviewzeile wird selektiert um auf die DataKey-zelle zugreifen zu können
                SubprojectGrid.SelectedIndex = int.Parse(btn.CommandArgument);

                TextBox NameTextBox = (TextBox)row.FindControl("NameTextBox");
                TextBox DescriptionTextBox = (TextBox)row.FindControl("DescriptionTextBox");
                TextBox BeginnTextBox = (TextBox)row.FindControl("BeginnTextBox");
                TextBox EndeTextBox = (TextBox)row.FindControl("EndeTextBox");
                TextBox SollTextBox = (TextBox)row.FindControl("SollTextBox");
                TextBox IstTextBox = (TextBox)row.FindControl("IstTextBox");

                DropDownList ZuständigDDL = (DropDownList)row.FindControl("ZuständigDDL");
                DropDownList DienstleistungDDL = (DropDownList)row.FindControl("DienstleistungDDL");
                TextBox StatusTextBox = (TextBox)row.FindControl("StatusTextBox");
                
                // DropDownList Verrechnung wird per Code mit INT-Werten erstellt.
                DropDownList VerrechnungDDL = (DropDownList)row.FindControl("VerrechnungDDL");

                // rowIndex is 0, so this reads the first key value, sub_project_id. Its text is
                // empty for an appended blank or copied row, which has no id yet.
                string Key = SubprojectGrid.SelectedDataKey[rowIndex].ToString();
                
                // An empty key inserts under the current main project; otherwise the existing
                // subproject is updated. Both calls pass the current time, the current contact id
                // and the raw text of the date and Soll boxes.
                if(Key == "")
                {
                    SubProject.Insert(Mainproject_id, NameTextBox.Text, DescriptionTextBox.Text, ZuständigDDL.SelectedValue
                                        , BeginnTextBox.Text , EndeTextBox.Text , SollTextBox.Text, DateTime.Now, Identity.ContactId,
                                         VerrechnungDDL.SelectedValue,DienstleistungDDL.SelectedValue);
                }
                else
                {
                    SubProject.Update(Key, NameTextBox.Text, DescriptionTextBox.Text, ZuständigDDL.SelectedValue
                                        ,BeginnTextBox.Text , EndeTextBox.Text, SollTextBox.Text, DateTime.Now, Identity.ContactId,
                                        VerrechnungDDL.SelectedValue,DienstleistungDDL.SelectedValue);
                }
               
                // Leaving edit mode and reloading shows the stored data.
                SubprojectGrid.EditIndex = -1;
                InitGrid(false, -1);
            }
        }

        protected void EditCommand(object sender, CommandEventArgs e)
        {
            // The row index from the button becomes the edit row, so the reload must return rows
            // in the same order for the index to point at the same subproject.
            SubprojectGrid.EditIndex = int.Parse(e.CommandArgument.ToString());
            InitGrid(false, -1);
        }

        /// <summary>
        /// The row index from the button is mapped to that row's sub_project_id through DataKeys.
        /// InitGrid then appends a copy in edit mode, which is stored only when saved.
        /// </summary>
        protected void CopyCommand(object sender, CommandEventArgs e)
        {
            // Textboxen in der Gridview werden mit den aktuellen DataTable-Werten gefüllt, um eine neue Zeile hinzuzufügen.
            InitGrid(false, int.Parse(SubprojectGrid.DataKeys[int.Parse(e.CommandArgument.ToString())][0].ToString()));
        }

        #endregion

        #region ServerValidate

        /// <summary>
        /// Checks the current edit row by reading Rows[EditIndex], so an edit row must exist. Each
        /// failing check marks its box invalid and sets IsValid to false, and each passing check
        /// marks its box valid. IsValid is never set back to true.
        /// </summary>
        protected void ValidateSubproject(object sender, ServerValidateEventArgs e)
        {
            int result = 0;

            TextBox NameTextBox = (TextBox)SubprojectGrid.Rows[SubprojectGrid.EditIndex].FindControl("NameTextBox");
            TextBox BeginnTextBox = (TextBox)SubprojectGrid.Rows[SubprojectGrid.EditIndex].FindControl("BeginnTextBox");
            TextBox EndeTextBox = (TextBox)SubprojectGrid.Rows[SubprojectGrid.EditIndex].FindControl("EndeTextBox");
            TextBox SollTextBox = (TextBox)SubprojectGrid.Rows[SubprojectGrid.EditIndex].FindControl("SollTextBox");


            // Soll may be empty; otherwise it must parse as Int32, so "12" passes and "1.5" fails.
            if (SollTextBox.Text != "" && !Int32.TryParse(SollTextBox.Text, out result))
            {
                Utility.InvalidateControl(SollTextBox);
                Utility.SetFocus(SollTextBox);
                e.IsValid = false;
            }
            else
            {
                Utility.ValidateControl(SollTextBox);
            }
			
            bool endOk = false;
			
            bool beginnOk = false;
			
            // A non-empty date is rejected when Utility.ValidateDate returns "0"; an empty date
            // counts as valid.
            if ((EndeTextBox.Text != "") && (Utility.ValidateDate(EndeTextBox.Text) == "0"))
            {
                Utility.InvalidateControl(EndeTextBox);
                Utility.SetFocus(EndeTextBox);
                e.IsValid = false;
            }
			else
			{
				endOk = true;
                Utility.ValidateControl(EndeTextBox);
			}
				
            if ((BeginnTextBox.Text != "") && (Utility.ValidateDate(BeginnTextBox.Text) == "0"))
            {
                Utility.InvalidateControl(BeginnTextBox);
                Utility.SetFocus(BeginnTextBox);
                e.IsValid = false;
            }
			else
			{
				beginnOk = true;
                Utility.ValidateControl(BeginnTextBox);
			}
				
			// The order of the dates is compared only when both passed their own checks.
			// CompareDates returning "0" marks both boxes invalid.
			if (beginnOk)
			{
	            if (endOk && (Utility.CompareDates(BeginnTextBox.Text,EndeTextBox.Text) == "0"))
	            {
	                Utility.InvalidateControl(BeginnTextBox);
	                Utility.InvalidateControl(EndeTextBox);
	                e.IsValid = false;
	            }
			}


            // The name is required; whitespace counts as present, since only the length is tested.
            if (NameTextBox.Text.Length == 0)
            {
                Utility.InvalidateControl(NameTextBox);
                Utility.SetFocus(NameTextBox);
                e.IsValid = false;
            }
            else
            {
                Utility.ValidateControl(NameTextBox);
            }

        }
        #endregion
    }
}
