/*
 * Lets an administrator maintain activity types with super_type 0, one language at a time. A
 * dropdown of active languages filters a grid, and the grid's edit command copies a row into the
 * text fields. The buttons then save, clear or delete that entry. Page_Load fills the labels and
 * reloads the grid on every request, so the grid always follows the language currently selected.
 * Save and delete reset the form through clear, which returns the dropdown to its first language
 * and rebinds the grid. Deleting goes through a confirmation panel, and only its Yes button runs
 * the statement.
 */
namespace Renmenex.Contact.RelationManagement.UI.Controls {
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Data.SqlClient;
	using Microsoft.ApplicationBlocks.Data;
	using Renmenex.Utility;
	using Renmenex.Labelling;
	using Renmenex.ContentUpdate;

	/// <summary>
	///		Summary description for ActivitytypeAdmin.
	/// </summary>
	public class ActivitytypeAdmin : System.Web.UI.UserControl {
		#region "Variables"
		/// <summary>
		/// Active languages, bound to the language dropdown only on the first request; on postbacks
		/// the dropdown keeps its items through view state.
		/// </summary>
		protected System.Data.DataSet DSLanguage;
		/// <summary>
		/// Activity types of the selected language, rebound to the grid each time LoadGrid runs.
		/// </summary>
		protected System.Data.DataSet DSTable;
		protected Renmenex.Contact.Labelling LocRM;                    
		#endregion

		#region "Member Variables"
		// UI Elements
		protected System.Web.UI.WebControls.LinkButton deleteLinkButton;
		protected System.Web.UI.WebControls.Label Label1;
		protected Renmenex.Labelling.Labelling CULabelling;

		#endregion

		/// <summary>
		/// Interface language id as text; it stays "0" when Identity.UILanguageId cannot be read,
		/// and it feeds both labelling objects.
		/// </summary>
		protected string MaskLanguage;

		#region "Server UI Elements"

         protected System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
		 protected System.Web.UI.HtmlControls.HtmlGenericControl lblNumber;
		 protected System.Web.UI.WebControls.Label txt_Nr;
		 protected System.Web.UI.HtmlControls.HtmlGenericControl lblactivitytype;
		 protected System.Web.UI.WebControls.TextBox txt_type;
		 protected System.Web.UI.HtmlControls.HtmlGenericControl lblLanguage;
		 protected System.Web.UI.WebControls.DropDownList ddl_fk_language_id;
		 protected System.Web.UI.WebControls.Label lblError;
		 protected System.Web.UI.WebControls.Button butSave;
		 protected System.Web.UI.WebControls.Button butDelete;
		 protected System.Web.UI.WebControls.Button butClear;
		 protected System.Web.UI.WebControls.DataGrid TableGrid;
		 protected System.Web.UI.WebControls.Panel Question;
		 protected System.Web.UI.HtmlControls.HtmlGenericControl lblDeleteQuestion;
		 protected System.Web.UI.WebControls.ImageButton DeleteCloseImageButton;
		 protected System.Web.UI.HtmlControls.HtmlGenericControl P1;
		 protected System.Web.UI.WebControls.Button butYesDelete;
		 protected System.Web.UI.WebControls.Button butNoDelete;

		#endregion



		protected void Page_Load(object sender, System.EventArgs e)
		{
			MaskLanguage="0";
			try{MaskLanguage = Identity.UILanguageId.ToString();}catch{}
			LocRM = new Renmenex.Contact.Labelling(MaskLanguage);
			CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));

            // The dropdown must be filled before LoadGrid, which reads its selected value; while
            // no selection has been made, that value is the first listed language.
            if (! Page.IsPostBack)
			{
				DSLanguage = DB.GetDataset("Select language_id , name From Language Where active = 1");
				ddl_fk_language_id.DataSource = DSLanguage;
				ddl_fk_language_id.DataTextField = "name";
				ddl_fk_language_id.DataValueField = "language_id";
				ddl_fk_language_id.DataBind();
			}

            TableGrid.Columns[2].HeaderText = CULabelling.getString("LanguageLabel");
            TableGrid.Columns[3].HeaderText = CULabelling.getString("NotationLabel");
            
            TitleLabel.InnerText = CULabelling.getString("ActivityTypeTabLabel");
            lblDeleteQuestion.InnerHtml = CULabelling.getString("DeleteQuestionMessage");
			lblNumber.InnerText = CULabelling.getString("NumberLabel");
			lblactivitytype.InnerText = CULabelling.getString("NotationLabel");
			lblLanguage.InnerText = CULabelling.getString("LanguageLabel");
			butSave.Text = CULabelling.getString("SaveButton");
			butDelete.Text = CULabelling.getString("DeleteButton");
			butClear.Text = CULabelling.getString("CancelButton");
            DeleteCloseImageButton.AlternateText = CULabelling.getString("CloseButton") ; 


			// Runs on postbacks too, before any button handler, so a handler that changes data
			// calls clear or LoadGrid again to show the result.
			LoadGrid();
		}

		private void TableGrid_EditCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			FillGUIFields(e.Item);
		}

		private void FillGUIFields(System.Web.UI.WebControls.DataGridItem dataRow)
		{
			// Cell 0 carries the number and cell 3 the text, while cell 1 holds the language id
			// that is matched against the dropdown values.
			txt_Nr.Text = dataRow.Cells[0].Text;
			txt_type.Text = dataRow.Cells[3].Text;
			// The old selection is cleared first, because a DropDownList rejects more than one
			// selected item.
			ddl_fk_language_id.SelectedIndex = -1;
			ddl_fk_language_id.Items.FindByValue(dataRow.Cells[1].Text).Selected = true;
			
		}

		#region Web Form-Designer generierter Code
		/// <summary>
		/// InitializeComponent hooks the grid's edit command before the base init runs.
		/// </summary>
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: Dieser Aufruf ist für den ASP.NET Web-Formular-Designer erforderlich.
			//
			InitializeComponent();
			base.OnInit(e);

		}
		
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{    
			this.TableGrid.EditCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.TableGrid_EditCommand);

		}
		#endregion

		private void LoadGrid()
		{
			// Only entries with super_type 0 are listed; the join to LANGUAGE gives each row its
			// language name as well.
			string sql = "Select activityType_ID, fk_language_id, activitytype, name " + 
				"from CR_Activitytype inner join LANGUAGE on " +
				"(CR_Activitytype.fk_language_id=LANGUAGE.language_id) where " +
				"CR_Activitytype.super_type=0 and " +
				"CR_Activitytype.fk_language_id=" + Convert.ToInt32(ddl_fk_language_id.SelectedValue);

			DSTable = DB.GetDataset(sql);
			TableGrid.DataSource = DSTable;
			TableGrid.DataKeyField = "activityType_ID";
			TableGrid.DataBind();
			TableGrid.Visible = true;
		}

		private void deleteLinkButton_Click(object sender, System.EventArgs e)
		{
			Question.Visible = false;
		}
		
		#region Click Events

		protected void Save_Click(object sender, System.EventArgs e)
		{
			SqlParameter[] sqlParam = new SqlParameter[4];
			string Nr = txt_Nr.Text;
			// An empty number field means a new entry, which gets the highest existing number plus
			// one, e.g. 8 when the highest is 7. When the table is empty the maximum is NULL, its
			// text is empty, and numbering starts at 1.
			if(Nr == "")
			{
				Nr = Renmenex.Contact.DB.GetScalar("Select max(activityType_id)+1 From CR_ACTIVITYTYPE ").ToString();
				
				if(Nr == "")
				{
					Nr = "1";
				}
			}
			// A number kept from the edit fields is sent unchanged with whichever language is
			// selected, so one number can hold one text per language; the delete statement
			// likewise matches on both columns.
			sqlParam[0] = new SqlParameter("@activityType_id", SqlDbType.Int);
			sqlParam[0].Value = Nr;

			sqlParam[1] = new SqlParameter("@fk_language_id", SqlDbType.Int);
			sqlParam[1].Value = ddl_fk_language_id.SelectedValue;

			sqlParam[2] = new SqlParameter("@activitytype", SqlDbType.VarChar, 50);
			sqlParam[2].Value = txt_type.Text;

			sqlParam[3] = new SqlParameter("@super_type", SqlDbType.Int);
			// Entries saved here always get super_type 0, the value LoadGrid filters on.
			sqlParam[3].Value = "0";

			Renmenex.Contact.DB.ExecuteNonQuerySP("CR_SaveActivitytype", sqlParam);
			clear();

		}

		protected void Delete_Click(object sender, System.EventArgs e)
		{
			// Only shows the confirmation panel; the row itself is removed in YesDelete_Click.
			Question.Visible = true;
		}

		protected void Clear_Click(object sender, System.EventArgs e)
		{
			clear();
		
		}

		private void clear()
		{
			// Setting SelectedIndex to -1 makes the dropdown's value fall back to its first item,
			// so the reloaded grid shows that language.
			txt_Nr.Text = "";
			txt_type.Text = "";
			ddl_fk_language_id.SelectedIndex = -1;

			LoadGrid();
		}

		protected void YesDelete_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Deletes the row whose number and language are in the form. A failure in the
				// conversions or in the statement shows the localized delete error instead of
				// throwing.
				DB.Execute("DELETE FROM CR_ACTIVITYTYPE WHERE activityType_id = " +
					Convert.ToInt32(txt_Nr.Text) + " AND fk_language_id=" + Convert.ToInt32(ddl_fk_language_id.SelectedValue));
			}
			catch
			{
				lblError.Text =	CULabelling.getString("DeleteErrorMessage");
			}

			// clear already rebinds the grid, and LoadGrid then binds it once more.
			Question.Visible = false;
			clear();
			LoadGrid();
		}

		#endregion

		private void ddl_fk_language_id_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Rebinds the grid for the newly chosen language.
			LoadGrid();
		}

		protected void butNoDelete_Click(object sender, System.EventArgs e)
		{
			Question.Visible = false;
		}


	}
}
