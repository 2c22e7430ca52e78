/*
 * Admin page for the address list: it filters, sorts and pages a grid, loads a clicked row into
 * the edit form, and inserts, updates or deletes single addresses through one Address instance.
 * The grid query follows four session values, clauselKey, clauselValue, sortingValue and
 * sortingOrder, which Page_Load sets on the first GET and the search, sorting and paging handlers
 * change before FillGrid. A fifth, addressID, holds the row selected for editing, with "-1"
 * meaning none. Further buttons build JSON, export and import Excel files, and start the
 * delete-all flow through ConfirmDelete.aspx.
 */
using System;
using System.Data;
using System.Configuration;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using MapSearch;
using Renmenex.Labelling;


namespace MapSearch
{
/// <summary>
/// C# implementation of Page object in _Default.aspx.cs
/// </summary>
public class _Default : System.Web.UI.Page 
{
	#region Constructor
	// ------------------------------------------------------------------
	public _Default()
	{
	}
	#endregion

	#region Declaration

    /// <summary>
    /// Created anew in Labelling on each first GET and only used there.
    /// </summary>
    protected Renmenex.Labelling.Labelling CULabelling;

	protected System.Web.UI.HtmlControls.HtmlForm form1;
	protected System.Web.UI.WebControls.Label MapSearchTitleLabel;
	protected System.Web.UI.WebControls.RegularExpressionValidator PlzRegExValidator;
	protected System.Web.UI.WebControls.RegularExpressionValidator LaengenGradRegExValidator;
	protected System.Web.UI.WebControls.RegularExpressionValidator BreitenGradRegExValidator;
	protected System.Web.UI.WebControls.ValidationSummary ValidationSummary;
	protected System.Web.UI.WebControls.Label StatusLabel;
	protected System.Web.UI.WebControls.Label MapSearchFilialenTypLabel;
	protected System.Web.UI.WebControls.CheckBox CheckBoxKat0;
	protected System.Web.UI.WebControls.CheckBox CheckBoxKat1;
	protected System.Web.UI.WebControls.CheckBox CheckBoxKat2;
	protected System.Web.UI.WebControls.CheckBox CheckBoxKat3;
	protected System.Web.UI.WebControls.CheckBox CheckBoxKat4;
	protected System.Web.UI.WebControls.CheckBox CheckBoxKat5;
	protected System.Web.UI.WebControls.Label MapSearchAdressdatenLabel;
	protected System.Web.UI.WebControls.Label MapSearchIDLabel;
	protected System.Web.UI.WebControls.TextBox IDTextBox;
	protected System.Web.UI.WebControls.ImageButton IDSuchenImageButton;
	protected System.Web.UI.WebControls.Label MapSearchNameLabel;
	protected System.Web.UI.WebControls.TextBox NameTextBox;
	protected System.Web.UI.WebControls.ImageButton NameSuchenImageButton;
	protected System.Web.UI.WebControls.Label MapSearchZusatzLabel;
	protected System.Web.UI.WebControls.TextBox ZusatzTextBox;
	protected System.Web.UI.WebControls.ImageButton ZusatzSuchenImageButton;
	protected System.Web.UI.WebControls.Label MapSearchStrasseLabel;
	protected System.Web.UI.WebControls.TextBox StrasseTextBox;
	protected System.Web.UI.WebControls.ImageButton StrasseSuchenImageButton;
	protected System.Web.UI.WebControls.Label MapSearchPlzLabel;
	protected System.Web.UI.WebControls.TextBox PlzTextBox;
	protected System.Web.UI.WebControls.ImageButton PlzSuchenImageButton;
	protected System.Web.UI.WebControls.Label MapSearchOrtLabel;
	protected System.Web.UI.WebControls.TextBox OrtTextBox;
	protected System.Web.UI.WebControls.ImageButton OrtSuchenImageButton;
	protected System.Web.UI.WebControls.Label MapSearchTelefonLabel;
	protected System.Web.UI.WebControls.TextBox TelefonTextBox;
	protected System.Web.UI.WebControls.Label MapSearchEmailLabel;
	protected System.Web.UI.WebControls.TextBox EmailTextBox;
	protected System.Web.UI.WebControls.ImageButton EmailSuchenImageButton;
	protected System.Web.UI.WebControls.Label MapSearchWebLabel;
	protected System.Web.UI.WebControls.TextBox WebTextBox;
	protected System.Web.UI.WebControls.Label MapSearchFaxLabel;
	protected System.Web.UI.WebControls.TextBox FaxTextBox;
	protected System.Web.UI.WebControls.Label MapSearchOeffungsZeitenLabel;
	protected System.Web.UI.WebControls.TextBox OeffnungsZeitenTextBox;
	protected System.Web.UI.WebControls.Label MapSearchLaengenGradLabel;
	protected System.Web.UI.WebControls.TextBox LaengenGradTextBox;
	protected System.Web.UI.WebControls.ImageButton LaengeSuchenImageButton;
	protected System.Web.UI.WebControls.Label MapSearchBreitenGradLabel;
	protected System.Web.UI.WebControls.TextBox BreitenGradTextBox;
	protected System.Web.UI.WebControls.ImageButton BreiteSuchenImageButton;
	protected System.Web.UI.WebControls.Label MapSearchExternalIDLabel;
	protected System.Web.UI.WebControls.TextBox ExternalIDTextBox;
	protected System.Web.UI.WebControls.ImageButton ExternalIDSuchenImageButton;
	protected System.Web.UI.WebControls.Label MapSearchFilialenTableLabel;
	/// <summary>
	/// Columns 0 to 6 get header texts in Labelling; RowDataBound expects a TypeLiteral control in
	/// every data row and at least eleven fields in each bound row.
	/// </summary>
	protected System.Web.UI.WebControls.GridView AddressGridView;
	protected System.Web.UI.WebControls.Button MapSearchSpeichernButton;
	protected System.Web.UI.WebControls.Button MapSearchAbbrechenButton;
	protected System.Web.UI.WebControls.Button MapSearchUpdateButton;
	protected System.Web.UI.WebControls.Button MapSearchDeletEntryButton;
	protected System.Web.UI.WebControls.Button MapSearchBuildXMLButton;
	protected System.Web.UI.WebControls.Button MapSearchExportExcelButton;
	protected System.Web.UI.WebControls.HyperLink MapSearchDownloadXLSHyperLink;
	/// <summary>
	/// Its file is only read in ImportExcelButton_Click.
	/// </summary>
	protected System.Web.UI.WebControls.FileUpload XLSFileUpload;
	protected System.Web.UI.WebControls.Button MapSearchImportExcelButton;
	protected System.Web.UI.WebControls.Button MapSearchDeletAllButton;
	
	#endregion declaration

	#region Variables
	// ------------------------------------------------------------------
	private Address address = new Address();
	#endregion

	#region Events
	//-------------------------------------------------------------------
	protected void Page_Load(object sender, System.EventArgs e)
	{
		// Cleared on every request, so a status message only shows in the response of the request
		// that set it.
		StatusLabel.Text = "";

		// The session keys are only created here. Every later handler reads them with ToString, so
		// a postback needs a first GET in the same session beforehand.
		if (!IsPostBack)
		{
			Session["clauselKey"] = "";
			Session["clauselValue"] = "";
			// The initial grid is sorted by ID_Adresse ascending, with an empty filter.
			Session["sortingValue"] = "ID_Adresse";
			Session["sortingOrder"] = "ASC";
			// "-1" means no address is selected for editing.
			Session["addressID"] = "-1";
			
			FillGrid();
			Labelling();

			// The cancel button only appears while a row is loaded for editing.
			MapSearchAbbrechenButton.Visible = false;

			// ConfirmDelete.aspx sends this status after its final delete.
			if ("deleteAll" == Request.QueryString["status"])
				StatusLabel.Text = "Adressen wurden gelöscht.";
		}
	}
	//-------------------------------------------------------------------
	private void Labelling()
	{
        CULabelling = new Renmenex.Labelling.Labelling(0);

        MapSearchTitleLabel.Text = CULabelling.getString("MapSearchTitleLabel");
        MapSearchFilialenTypLabel.Text = CULabelling.getString("MapSearchFilialenTypLabel");
        // Filialentypen
        Renmenex.ContentUpdate.Field CUCheckBoxes = new Renmenex.ContentUpdate.Field();
            // Same reuse of one Field instance as elsewhere: Value is read right after each
            // LoadByName.
            CUCheckBoxes.LoadByName("MapSearchKat0");
            CheckBoxKat0.Text = CUCheckBoxes.Value;
            CUCheckBoxes.LoadByName("MapSearchKat1");
            CheckBoxKat1.Text = CUCheckBoxes.Value;
            CUCheckBoxes.LoadByName("MapSearchKat2");
            CheckBoxKat2.Text = CUCheckBoxes.Value;
            CUCheckBoxes.LoadByName("MapSearchKat3");
            CheckBoxKat3.Text = CUCheckBoxes.Value;
            CUCheckBoxes.LoadByName("MapSearchKat4");
            CheckBoxKat4.Text = CUCheckBoxes.Value;
            CUCheckBoxes.LoadByName("MapSearchKat5");
            CheckBoxKat5.Text = CUCheckBoxes.Value;
        MapSearchAdressdatenLabel.Text = CULabelling.getString("MapSearchAdressdatenLabel");
        MapSearchIDLabel.Text = CULabelling.getString("MapSearchIDLabel");
        MapSearchNameLabel.Text = CULabelling.getString("MapSearchNameLabel");
        MapSearchOeffungsZeitenLabel.Text = CULabelling.getString("MapSearchOeffungsZeitenLabel");
        MapSearchOrtLabel.Text = CULabelling.getString("MapSearchOrtLabel");
        MapSearchPlzLabel.Text = CULabelling.getString("MapSearchPlzLabel");
        MapSearchStrasseLabel.Text = CULabelling.getString("MapSearchStrasseLabel");
        MapSearchTelefonLabel.Text = CULabelling.getString("MapSearchTelefonLabel");
        MapSearchTitleLabel.Text = CULabelling.getString("MapSearchTitleLabel");
        MapSearchWebLabel.Text = CULabelling.getString("MapSearchWebLabel");
        MapSearchZusatzLabel.Text = CULabelling.getString("MapSearchZusatzLabel");
        MapSearchExternalIDLabel.Text = CULabelling.getString("MapSearchExternalIDLabel");
        MapSearchFilialenTableLabel.Text = CULabelling.getString("MapSearchFilialenTableLabel");

        MapSearchSpeichernButton.Text = CULabelling.getString("MapSearchSpeichernButton");
        MapSearchAbbrechenButton.Text = CULabelling.getString("MapSearchAbbrechenButton");
        MapSearchUpdateButton.Text = CULabelling.getString("MapSearchUpdateButton");
        MapSearchBuildXMLButton.Text = CULabelling.getString("MapSearchBuildXMLButton");
        MapSearchExportExcelButton.Text = CULabelling.getString("MapSearchExportExcelButton");
        MapSearchImportExcelButton.Text = CULabelling.getString("MapSearchImportExcelButton");
        MapSearchDownloadXLSHyperLink.Text = CULabelling.getString("MapSearchDownloadXLSHyperLink");
        MapSearchDeletEntryButton.Text = CULabelling.getString("MapSearchDeletEntryButton");
        MapSearchDeletAllButton.Text = CULabelling.getString("MapSearchDeletAllButton");

        // GridView
        AddressGridView.Columns[0].HeaderText = "";
        // These column indexes must match the GridView columns in the markup; column 0 gets an
        // empty header.
        AddressGridView.Columns[1].HeaderText = CULabelling.getString("MapSearchHeaderID");
        AddressGridView.Columns[2].HeaderText = CULabelling.getString("MapSearchHeaderTyp");
        AddressGridView.Columns[3].HeaderText = CULabelling.getString("MapSearchHeaderName");
        AddressGridView.Columns[4].HeaderText = CULabelling.getString("MapSearchHeaderZusatz");
        AddressGridView.Columns[5].HeaderText = CULabelling.getString("MapSearchHeaderPlz");
        AddressGridView.Columns[6].HeaderText = CULabelling.getString("MapSearchHeaderOrt");
    }
	//-------------------------------------------------------------------
	private void SetSessionVariables(string clauselKey, string clauselValue, string sortingValue)
	{
		// The filter key and value are always replaced and trimmed; an empty value is passed on as
		// an empty string.
		Session["clauselKey"] =  clauselKey.Trim();
		Session["clauselValue"]  = clauselValue.Trim();
		// An empty sortingValue, as every search button sends, leaves column and direction
		// unchanged. A new column takes over and keeps the current direction, while the same
		// column again flips it. Example: from ID_Adresse ASC, clicking Name gives Name ASC, Name
		// again gives Name DESC, then Plz gives Plz DESC.
		if ("" != sortingValue.Trim())
		{
			if (sortingValue.Trim() != Session["sortingValue"].ToString())
				Session["sortingValue"] = sortingValue.Trim();
			else
			{
				if ("ASC" == Session["sortingOrder"].ToString())
					Session["sortingOrder"] = "DESC";
				else
					Session["sortingOrder"] = "ASC";

			}
		}
	}
	//-------------------------------------------------------------------
	private void FillGrid()
	{
		// Reads all four grid keys from the session, so each must hold a value set on an earlier
		// request.
		address.FillGrid(AddressGridView, Session["clauselKey"].ToString(), Session["clauselValue"].ToString(), Session["sortingValue"].ToString(), Session["sortingOrder"].ToString());
	}
	//-------------------------------------------------------------------
	protected void IDSuchenImageButton_Click(object sender, ImageClickEventArgs e)
	{
		// Each search button filters on one column named by the key, using the trimmed text of its
		// box, and keeps the current sort. A new search replaces the previous filter, so filters
		// never combine.
		SetSessionVariables("ID_Adresse", IDTextBox.Text, "");
		FillGrid();
	}
	//-------------------------------------------------------------------
	protected void NameSuchenImageButton_Click(object sender, ImageClickEventArgs e)
	{
		SetSessionVariables("Name", NameTextBox.Text, "");
		FillGrid();
	}
	//-------------------------------------------------------------------
	protected void ZusatzSuchenImageButton_Click(object sender, ImageClickEventArgs e)
	{
		SetSessionVariables("Zusatz", ZusatzTextBox.Text, "");
		FillGrid();
	}
	//-------------------------------------------------------------------
	protected void StrasseSuchenImageButton_Click(object sender, ImageClickEventArgs e)
	{
		SetSessionVariables("Strasse", StrasseTextBox.Text, "");
		FillGrid();
	}
	//-------------------------------------------------------------------
	protected void OrtSuchenImageButton_Click(object sender, ImageClickEventArgs e)
	{
		SetSessionVariables("Ort", OrtTextBox.Text, "");
		FillGrid();
	}
	//-------------------------------------------------------------------
	protected void PlzSuchenImageButton_Click(object sender, ImageClickEventArgs e)
	{
		SetSessionVariables("Plz", PlzTextBox.Text, "");
		FillGrid();
	}
	//-------------------------------------------------------------------
	protected void EmailSuchenImageButton_Click(object sender, ImageClickEventArgs e)
	{
		SetSessionVariables("Email", EmailTextBox.Text, "");
		FillGrid();
	}
	//-------------------------------------------------------------------
	protected void LaengeSuchenImageButton_Click(object sender, ImageClickEventArgs e)
	{
		SetSessionVariables("Laengengrad", LaengenGradTextBox.Text, "");
		FillGrid();
	}
	//-------------------------------------------------------------------
	protected void BreiteSuchenImageButton_Click(object sender, ImageClickEventArgs e)
	{
		SetSessionVariables("Breitengrad", BreitenGradTextBox.Text, "");
		FillGrid();
	}
	//-------------------------------------------------------------------
	protected void ExternalIDSuchenImageButton_Click(object sender, ImageClickEventArgs e)
	{
		SetSessionVariables("ExtId", ExternalIDTextBox.Text, "");
		FillGrid();
	}
	//--------------------------------------------------------------------
	protected void SpeichernButton_Click(object sender, System.EventArgs e)
	{
		// Category states go in as the strings "True" or "False" from bool.ToString. IDTextBox is
		// not passed, so an insert takes no ID from the form.
		address.InsertAddress(ExternalIDTextBox.Text, NameTextBox.Text, ZusatzTextBox.Text, StrasseTextBox.Text, PlzTextBox.Text,
			OrtTextBox.Text, TelefonTextBox.Text, EmailTextBox.Text, WebTextBox.Text, FaxTextBox.Text, OeffnungsZeitenTextBox.Text,
			LaengenGradTextBox.Text, BreitenGradTextBox.Text, CheckBoxKat0.Checked.ToString(), CheckBoxKat1.Checked.ToString(), CheckBoxKat2.Checked.ToString(),
			CheckBoxKat3.Checked.ToString(), CheckBoxKat4.Checked.ToString(), CheckBoxKat5.Checked.ToString());

		// Empties the form and re-ticks Kat0, then reloads the grid with the session filter and
		// sort.
		ResetForm();
		FillGrid();
        StatusLabel.Text = "Daten wurden gesichert.";

		// Leaves the page in insert mode, with update and single delete hidden.
		MapSearchUpdateButton.Enabled = false;
		MapSearchUpdateButton.Visible = false;
		MapSearchDeletEntryButton.Enabled = false;
		MapSearchDeletEntryButton.Visible = false;
	}
	//--------------------------------------------------------------------
	protected void UpdateButton_Click(object sender, System.EventArgs e)
	{
		// Uses the ID that RowCommand stored in the session, not IDTextBox; with "-1" stored, -1
		// is what gets passed.
		address.UpdateAddress(Convert.ToInt32(Session["addressID"].ToString()), ExternalIDTextBox.Text, NameTextBox.Text, ZusatzTextBox.Text,
			StrasseTextBox.Text, PlzTextBox.Text, OrtTextBox.Text, TelefonTextBox.Text, EmailTextBox.Text, WebTextBox.Text, FaxTextBox.Text,
			OeffnungsZeitenTextBox.Text, LaengenGradTextBox.Text, BreitenGradTextBox.Text, CheckBoxKat0.Checked.ToString(), CheckBoxKat1.Checked.ToString(),
			CheckBoxKat2.Checked.ToString(), CheckBoxKat3.Checked.ToString(), CheckBoxKat4.Checked.ToString(), CheckBoxKat5.Checked.ToString());

		ResetForm();
		// Ends edit mode; another update or delete needs a new Select first.
		Session["addressID"] = "-1";
	
		FillGrid();
        StatusLabel.Text = "Daten wurden aktualisiert.";

		MapSearchUpdateButton.Enabled = false;
		MapSearchUpdateButton.Visible = false;
		MapSearchSpeichernButton.Visible = true;
		MapSearchAbbrechenButton.Visible = false;
		MapSearchDeletEntryButton.Enabled = false;
		MapSearchDeletEntryButton.Visible = false;
	}
	//--------------------------------------------------------------------
	protected void AddressGridView_PageIndexChanging(object sender, GridViewPageEventArgs e)
	{
		// Moves to the requested page and rebinds with unchanged filter and sort.
		AddressGridView.PageIndex = e.NewPageIndex;
		FillGrid();
	}
	//--------------------------------------------------------------------
	protected void AddressGridView_Sorting(object sender, GridViewSortEventArgs e)
	{
		// Keeps the current filter and passes the clicked column, so SetSessionVariables either
		// sets the new column or flips the direction.
		SetSessionVariables( Session["clauselKey"].ToString() , Session["clauselValue"].ToString(), e.SortExpression);
		FillGrid();
	}
	//--------------------------------------------------------------------
	protected void AddressGridView_RowCommand(object sender, GridViewCommandEventArgs e)
	{
		// Only the Select command is handled. CommandArgument must be the numeric address ID,
		// since Convert.ToInt32 throws otherwise.
		if ("Select" == e.CommandName)
		{
			address.Load(Convert.ToInt32(e.CommandArgument));
            
			// Each FilialeTyp value must be convertible by Convert.ToBoolean, such as the "True"
			// and "False" strings the save handlers pass.
			CheckBoxKat0.Checked = Convert.ToBoolean(address.FilialeTyp0);
			CheckBoxKat1.Checked = Convert.ToBoolean(address.FilialeTyp1);
			CheckBoxKat2.Checked = Convert.ToBoolean(address.FilialeTyp2);
			CheckBoxKat3.Checked = Convert.ToBoolean(address.FilialeTyp3);
			CheckBoxKat4.Checked = Convert.ToBoolean(address.FilialeTyp4);
			CheckBoxKat5.Checked = Convert.ToBoolean(address.FilialeTyp5);
			
			IDTextBox.Text = address.AddressID.ToString();
			NameTextBox.Text = address.Name;
			ZusatzTextBox.Text = address.Zusatz;
			StrasseTextBox.Text = address.Strasse;
			PlzTextBox.Text = Convert.ToString(address.Plz);
			OrtTextBox.Text = address.Ort;
			TelefonTextBox.Text = address.Telefon;
			EmailTextBox.Text = address.Email;
			WebTextBox.Text = address.Web;
			FaxTextBox.Text = address.Fax;
			OeffnungsZeitenTextBox.Text = address.Zeiten;
			ExternalIDTextBox.Text = address.ExternalID;

			// A zero coordinate shows as the literal 0.0 rather than Convert.ToString's "0"; other
			// values are formatted with the current culture.
			if (0 != address.LaengenGrad)
				LaengenGradTextBox.Text = Convert.ToString(address.LaengenGrad);
			else
				LaengenGradTextBox.Text = "0.0";
			if (0 != address.BreitenGrad)
				BreitenGradTextBox.Text = Convert.ToString(address.BreitenGrad);
			else
				BreitenGradTextBox.Text = ("0.0");

			// UpdateButton_Click and MapSearchDeletEntryButton_Click act on this stored ID.
			Session["addressID"] = Convert.ToString(e.CommandArgument);
			
			// Switches to edit mode: update, cancel and single delete are shown, save is hidden.
			MapSearchUpdateButton.Enabled = true;
			MapSearchUpdateButton.Visible = true;
			MapSearchSpeichernButton.Visible = false;
			MapSearchAbbrechenButton.Visible = true;
			MapSearchDeletEntryButton.Enabled = true;
			MapSearchDeletEntryButton.Visible = true;
		}
	}
	//--------------------------------------------------------------------
	protected void AddressGridView_RowDataBound(object sender, GridViewRowEventArgs e)
	{
		// Header, footer and pager rows are skipped, because only data rows carry a DataRowView.
		if(e.Row.RowType == DataControlRowType.DataRow)
		{
			Literal currentRowTypeLiteral = (Literal)e.Row.FindControl("TypeLiteral");
            
			DataRowView drv = (DataRowView)e.Row.DataItem;

			currentRowTypeLiteral.Text = "";

			// Fields 5 to 10 hold the type names; DBNull reads as an empty string and is skipped.
			// Fields 5 to 9 add the name plus ", ", and field 10 adds its name alone. For example,
			// fields 5, 7 and 10 holding A, C and F give A, C, F.
			if(null != drv[5] && "" != drv[5].ToString() )
				currentRowTypeLiteral.Text = currentRowTypeLiteral.Text + drv[5].ToString() + ", ";
			if(null != drv[6] && "" != drv[6].ToString())
				currentRowTypeLiteral.Text = currentRowTypeLiteral.Text + drv[6].ToString() + ", ";
			if(null != drv[7] && "" != drv[7].ToString())
				currentRowTypeLiteral.Text = currentRowTypeLiteral.Text + drv[7].ToString() + ", ";
			if(null != drv[8] && "" != drv[8].ToString())
				currentRowTypeLiteral.Text = currentRowTypeLiteral.Text + drv[8].ToString() + ", ";
			if(null != drv[9] && "" != drv[9].ToString())
				currentRowTypeLiteral.Text = currentRowTypeLiteral.Text + drv[9].ToString() + ", ";
			if(null != drv[10] && "" != drv[10].ToString())
				currentRowTypeLiteral.Text = currentRowTypeLiteral.Text  + drv[10].ToString() ;
		}
	}
	//--------------------------------------------------------------------
	private void ResetForm()
	{
		// Kat0 is ticked by default for a new entry. Session addressID is left as it is, and
		// callers reset it themselves.
		CheckBoxKat0.Checked = true;
		CheckBoxKat1.Checked = false;
		CheckBoxKat2.Checked = false;
		CheckBoxKat3.Checked = false;
		CheckBoxKat4.Checked = false;
		CheckBoxKat5.Checked = false;
		IDTextBox.Text = "";
		NameTextBox.Text = "";
		ZusatzTextBox.Text = "";
		StrasseTextBox.Text = "";
		PlzTextBox.Text = "";
		OrtTextBox.Text = "";
		TelefonTextBox.Text = "";
		EmailTextBox.Text = "";
		WebTextBox.Text = "";
		FaxTextBox.Text = "";
		OeffnungsZeitenTextBox.Text = "";
		LaengenGradTextBox.Text = "";
		BreitenGradTextBox.Text = "";
		ExternalIDTextBox.Text = "";
	}
	//--------------------------------------------------------------------
	protected void BuildXMLButton_Click(object sender, EventArgs e)
	{
		// The config values PathJSON and PathJSONLive are virtual paths mapped to disk here; the
		// Script process step calls the same BuildJSON with its task paths.
		address.BuildJSON(Server.MapPath(ConfigurationManager.AppSettings["PathJSON"]), Server.MapPath(ConfigurationManager.AppSettings["PathJSONLive"]));
        StatusLabel.Text = "Builded JSON.";
	}
	//--------------------------------------------------------------------
	protected void ExportExcelButton_Click(object sender, EventArgs e)
	{
		// Writes the export to the PathXLS location from the template file and sets no status
		// message.
		address.ExportExcelXLS(Server.MapPath(ConfigurationManager.AppSettings["PathXLS"]), Server.MapPath(ConfigurationManager.AppSettings["PathXLSFilialenTemplate"]));
	}
	//--------------------------------------------------------------------
	protected void ImportExcelButton_Click(object sender, EventArgs e)
	{
		if (XLSFileUpload.HasFile)
		{
			// The upload is saved to the same PathXLS location the export writes to, replacing any
			// file there, and is then imported from that path.
			XLSFileUpload.SaveAs(Server.MapPath(ConfigurationManager.AppSettings["PathXLS"]));
			
			address.ImportExcelXLS(Server.MapPath(ConfigurationManager.AppSettings["PathXLS"]));

			// Reloads the grid with the current filter and sort so the imported data appears.
			FillGrid();

		}
		else
			StatusLabel.Text = "Sie müssen zuerst eine Datei auswählen.";
		
	}
	//--------------------------------------------------------------------
	protected void MapSearchAbbrechenButton_Click(object sender, EventArgs e)
	{
		// Leaves edit mode without saving and clears the form.
		ResetForm();
		MapSearchUpdateButton.Visible = false;
		MapSearchSpeichernButton.Visible = true;
		MapSearchAbbrechenButton.Visible = false;
		MapSearchDeletEntryButton.Enabled = false;
		MapSearchDeletEntryButton.Visible = false;
	}
	//-------------------------------------------------------------------
	protected void MapSearchDeletEntryButton_Click(object sender, EventArgs e)
	{
		// Deletes the address whose ID Select stored; this button is only shown in edit mode.
		address.DeleteAddress(Convert.ToInt32(Session["addressID"].ToString()));

		ResetForm();
		Session["addressID"] = "-1";
		FillGrid();

		StatusLabel.Text = "Eintrag wurde gelöscht.";

		MapSearchUpdateButton.Enabled = false;
		MapSearchUpdateButton.Visible = false;
		MapSearchSpeichernButton.Visible = true;
		MapSearchAbbrechenButton.Visible = false;
		MapSearchDeletEntryButton.Enabled = false;
		MapSearchDeletEntryButton.Visible = false;
	}
	//-------------------------------------------------------------------
	protected void MapSearchDeletAllButton_Click(object sender, EventArgs e)
	{
		// The bulk delete itself runs on ConfirmDelete.aspx after two confirmations.
		Response.Redirect("ConfirmDelete.aspx");
	}
	//-------------------------------------------------------------------
	#endregion

}
}
