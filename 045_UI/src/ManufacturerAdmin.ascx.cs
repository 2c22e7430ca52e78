/*
 * Edits the manufacturer list in one control. A grid shows every manufacturer, and selecting a row
 * copies it into the form. Save writes the form back as a new or existing record, depending on
 * whether IDTextBox holds an id. Delete first shows a confirmation popup, and only its OK button
 * removes the record. The grid is rebound only on the first request and after a save or delete.
 * All captions come from CULabelling, so the host must set that property before the first
 * Page_Load.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Renmenex.Labelling;
using Renmenex.Shop;

public partial class ManufacturerAdmin : System.Web.UI.UserControl
{
    #region Member
    /// <summary>
    /// Backing field for CULabelling; Labelling() and the status list texts read from it on the
    /// first request.
    /// </summary>
    private Labelling mCULabelling;
    #endregion


    #region Controls
    protected ValidationSummary ValidationSummary1;
    protected HtmlGenericControl HeaderPart;
    protected Label ManufacturerLabel;
    protected TextBox ManufacturerTextBox;
    protected RequiredFieldValidator ManufacturerValidator;
    protected TextBox IDTextBox;
    protected Label StatusLabel;
    protected DropDownList StatusDropDownList;
    protected GridView ManufacturerGrid;
    protected Button SaveButton;
    protected Button CancelButton;
    protected Button DeleteButton;
    protected HtmlGenericControl DeletePopUp;
    protected Literal DeleteLiteral;
    protected ImageButton DeleteClose;
    protected Literal DeleteMessage;
    protected Button DeleteOKButton;
    protected Button DeleteCancelButton;
    #endregion


    #region Property
    public Labelling CULabelling
    {
        get { return mCULabelling; }
        set { mCULabelling = value; }
    }
    #endregion


    #region Methods
    /// <summary>
    /// Runs its setup only on the first request. The status items use the values "1" (active) and
    /// "0" (deactivated): SaveButton_Click parses these back into Status, and the grid handler
    /// selects them by Status.ToString().
    /// </summary>
    protected void Page_Load(object sender, EventArgs e)
    {
        if (!IsPostBack)
        {
            Labelling();
            FillGrid();

            StatusDropDownList.Items.Clear();
            StatusDropDownList.Items.Add(new ListItem(CULabelling.getString("ActiveLabel"), "1"));
            StatusDropDownList.Items.Add(new ListItem(CULabelling.getString("DeactivatedLabel"), "0"));
        }
    }

    /// <summary>
    /// ShowAll is set so the grid lists every manufacturer. DataKeyNames "ID" makes SelectedValue
    /// return the row's ID in ManufacturerGrid_SelectedIndexChanged.
    /// </summary>
    private void FillGrid()
    {
        Manufacturers manufacturers = new Manufacturers();
        manufacturers.ShowAll = true;
        manufacturers.Load();

        ManufacturerGrid.DataSource = manufacturers;
        ManufacturerGrid.DataKeyNames = new string[] { "ID" };
        ManufacturerGrid.DataBind();
    }

    private void Labelling()
    {
        ManufacturerLabel.Text = CULabelling.getString("ManufacturerLabel");
        HeaderPart.InnerText = CULabelling.getString("ManufacturerLabel");
        StatusLabel.Text = CULabelling.getString("StatusLabel");
        
        //GridView HeaderText Property						  		
        ManufacturerGrid.Columns[0].HeaderText = CULabelling.getString("ManufacturerLabel");
    
        SaveButton.Text = CULabelling.getString("SaveButton");
        CancelButton.Text = CULabelling.getString("CancelButton");
        DeleteButton.Text = CULabelling.getString("DeleteButton");
        DeleteOKButton.Text = CULabelling.getString("OKButton");
        DeleteCancelButton.Text = CULabelling.getString("CancelButton");
        DeleteLiteral.Text = CULabelling.getString("DeleteLabel");
        DeleteMessage.Text = CULabelling.getString("DeleteQuestionMessage");

        // ValidationSummary's Text Property
        ManufacturerValidator.ErrorMessage = CULabelling.getString("RequiredValidationErrorMessage");
    }

    /// <summary>
    /// Loads the chosen manufacturer by its key and fills the form. Status must be 1 or 0 to match
    /// one of the status list items.
    /// </summary>
    protected void ManufacturerGrid_SelectedIndexChanged(object sender, EventArgs e)
    {
        int id = Convert.ToInt32(ManufacturerGrid.SelectedValue);

        Manufacturer manufacturer = new Manufacturer();
        manufacturer.ID = id;
        manufacturer.Load();

        ManufacturerTextBox.Text = manufacturer.Manufacturername;
        IDTextBox.Text = manufacturer.ID.ToString();
        StatusDropDownList.SelectedValue = manufacturer.Status.ToString();
    }

    /// <summary>
    /// Builds a Manufacturer from the form. The ID is assigned only when IDTextBox holds one from a
    /// grid selection; an empty box leaves it unset.
    /// </summary>
    protected void SaveButton_Click(object sender, EventArgs e)
    {
        Manufacturer manufacturer = new Manufacturer();
        manufacturer.Manufacturername = ManufacturerTextBox.Text;
        manufacturer.Status = Convert.ToInt32(StatusDropDownList.SelectedValue);

        if (IDTextBox.Text != "") { manufacturer.ID = Convert.ToInt32(IDTextBox.Text); }

        manufacturer.Save();

        // The grid is rebound so it shows the saved values. The form is then cleared, so the next
        // save starts with no id.
        FillGrid();
        ClearForm();
    }

    protected void CancelButton_Click(object sender, EventArgs e)
    {
        ClearForm();
    }

    private void ClearForm()
    {
        IDTextBox.Text = "";

        ManufacturerTextBox.Text = "";
    }

    /// <summary>
    /// The popup opens only when a record is selected. The status list is hidden while the popup
    /// shows.
    /// </summary>
    protected void DeleteButton_Click(object sender, EventArgs e)
    {
        if (IDTextBox.Text != "")
        {
            DeletePopUp.Visible = true;
            ShowDropDowns(false);
        }
    }

    /// <summary>
    /// Reads the id from IDTextBox, which DeleteButton_Click checked as non-empty before the popup
    /// could be confirmed.
    /// </summary>
    private void DeleteManufacturer()
    {
        Manufacturer manufacturer = new Manufacturer();
        manufacturer.ID = Convert.ToInt32(IDTextBox.Text);
        manufacturer.Delete();

        FillGrid();
        ClearForm();
    }

    /// <summary>
    /// Toggles only the status list; every popup handler passes false on open and true on close.
    /// </summary>
    private void ShowDropDowns(bool show)
    {
        StatusDropDownList.Visible = show;
    }

    /// <summary>
    /// Deletes the record first, then closes the popup and shows the status list again.
    /// </summary>
    protected void DeleteOKButton_Click(object sender, EventArgs e)
    {
        DeleteManufacturer();
        DeletePopUp.Visible = false;
        ShowDropDowns(true);
    }

    /// <summary>
    /// Closes the popup without deleting; IDTextBox keeps the selection.
    /// </summary>
    protected void DeleteCancelButton_Click(object sender, EventArgs e)
    {
        DeletePopUp.Visible = false;
        ShowDropDowns(true);
    }

    /// <summary>
    /// Same as the cancel button, for the image button's click event.
    /// </summary>
    protected void CloseDeletePopup_Click(object sender, ImageClickEventArgs e)
    {
        DeletePopUp.Visible = false;
        ShowDropDowns(true);
    }    
    #endregion
}
