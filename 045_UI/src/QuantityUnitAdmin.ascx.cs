/*
 * Edits quantity units whose name and status are loaded and saved per language, chosen in
 * LanguageDropDownList. The language list is built from the Obj whose id is in the obj_id query
 * value. Page_Load rebinds the grid on every request using the posted language. Selecting a row or
 * switching language fills the form for that language. Save keeps the form filled after writing.
 * Delete asks in a popup first and removes the unit by ID alone.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;
using Renmenex.Shop;

public partial class QuantityUnitAdmin : System.Web.UI.UserControl
{
    #region Member
    private Labelling mCULabelling;
    /// <summary>
    /// Set only while the language list is first filled; its Languages collection supplies the
    /// Name/ID pairs for that list.
    /// </summary>
    private Obj mObj;
    #endregion


    #region Controls
    protected ValidationSummary ValidationSummary1;
    protected HtmlGenericControl HeaderPart;
    protected Label QuantityUnitLabel;
    protected TextBox QuantityUnitTextBox;
    protected TextBox IDTextBox;
    protected Label StatusLabel;
    protected DropDownList StatusDropDownList;
    protected Label LanguageLabel;
    protected DropDownList LanguageDropDownList;
    protected GridView QuantityUnitGrid;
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
    /// Labels and status items ("1" active, "0" deactivated) are set only on the first request. The
    /// language list and grid are handled on every request.
    /// </summary>
    protected void Page_Load(object sender, EventArgs e)
    {
        if (!IsPostBack)
        {
            Labelling();
            StatusDropDownList.Items.Clear();
            StatusDropDownList.Items.Add(new ListItem(CULabelling.getString("ActiveLabel"), "1"));
            StatusDropDownList.Items.Add(new ListItem(CULabelling.getString("DeactivatedLabel"), "0"));
        }

        // Without obj_id the language list is never filled.
        if (!string.IsNullOrEmpty(Request.QueryString["obj_id"]))
        {
            // The list is bound only while it has no items, so a rebind does not reset the user's
            // language choice on later postbacks.
            if (LanguageDropDownList.Items.Count == 0)
            {
                mObj = new Obj(Convert.ToInt32(Request.QueryString["obj_id"]));
                LanguageDropDownList.DataSource = mObj.Languages;
                LanguageDropDownList.DataTextField = "Name";
                LanguageDropDownList.DataValueField = "ID";
                LanguageDropDownList.DataBind();
            }
        }

        // This needs a selected language; without obj_id in the query string the list stays empty
        // and its empty value is taken as 0.
        FillGrid();
    }

    /// <summary>
    /// The language id is SelectedValue parsed as a number, or 0 when it is empty: "3" gives 3 and
    /// "" gives 0. ShowAll lists units of every status, and DataKeyNames "ID" feeds SelectedValue
    /// in the grid handler.
    /// </summary>
    private void FillGrid()
    {
        QuantityUnits quantityunits = new QuantityUnits();
        quantityunits.ShowAll = true;
        quantityunits.LanguageID = LanguageDropDownList.SelectedValue != "" ? Convert.ToInt32(LanguageDropDownList.SelectedValue) : 0;
        quantityunits.Load();

        QuantityUnitGrid.DataSource = quantityunits;
        QuantityUnitGrid.DataKeyNames = new string[] { "ID" };
        QuantityUnitGrid.DataBind();
    }

    private void Labelling()
    {
        QuantityUnitLabel.Text = CULabelling.getString("QuantityLabel");
        LanguageLabel.Text = CULabelling.getString("LanguageLabel");
        HeaderPart.InnerText = CULabelling.getString("QuantityLabel");
        StatusLabel.Text = CULabelling.getString("StatusLabel");
        
        //GridView HeaderText Property						  		
        QuantityUnitGrid.Columns[0].HeaderText = CULabelling.getString("QuantityLabel");
    
        SaveButton.Text = CULabelling.getString("SaveButton");
        CancelButton.Text = CULabelling.getString("CancelButton");
        DeleteButton.Text = CULabelling.getString("DeleteButton");
        DeleteOKButton.Text = CULabelling.getString("OKButton");
        DeleteCancelButton.Text = CULabelling.getString("CancelButton");
        DeleteLiteral.Text = CULabelling.getString("DeleteLabel");
        DeleteMessage.Text = CULabelling.getString("DeleteQuestionMessage");
    }

    /// <summary>
    /// Loads the unit in the current language. Unlike FillGrid, an empty language value is not
    /// mapped to 0 here, and Convert.ToInt32("") throws FormatException, so a language must be
    /// selected.
    /// </summary>
    protected void QuantityUnitGrid_SelectedIndexChanged(object sender, EventArgs e)
    {
        int id = Convert.ToInt32(QuantityUnitGrid.SelectedValue);

        QuantityUnit quantityunit = new QuantityUnit();
        quantityunit.ID = id;
        quantityunit.LanguageID = Convert.ToInt32(LanguageDropDownList.SelectedValue);
        quantityunit.Load();

        QuantityUnitTextBox.Text = quantityunit.QuantityUnitName.ToString();
        IDTextBox.Text = quantityunit.ID.ToString();
        StatusDropDownList.SelectedValue = quantityunit.Status.ToString();
    }

    /// <summary>
    /// Writes the name and status for the selected language. The ID is set only when a grid row was
    /// chosen; otherwise it stays unset.
    /// </summary>
    protected void SaveButton_Click(object sender, EventArgs e)
    {
        QuantityUnit quantityunit = new QuantityUnit();
        quantityunit.QuantityUnitName = QuantityUnitTextBox.Text;
        quantityunit.Status = Convert.ToInt32(StatusDropDownList.SelectedValue);
        quantityunit.LanguageID = Convert.ToInt32(LanguageDropDownList.SelectedValue);

        if (IDTextBox.Text != "") { quantityunit.ID = Convert.ToInt32(IDTextBox.Text); }

        quantityunit.Save();

        // The form is not cleared, so IDTextBox keeps its id and a later language switch reloads
        // this same unit.
        FillGrid();
    }

    protected void CancelButton_Click(object sender, EventArgs e)
    {
        ClearForm();
    }

    private void ClearForm()
    {
        IDTextBox.Text = "";

        QuantityUnitTextBox.Text = "";
    }

    /// <summary>
    /// The popup opens only when a unit is selected. Both drop-downs are hidden while it shows.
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
    /// Only the ID is set, with no LanguageID, before Delete is called.
    /// </summary>
    private void DeleteQuantityUnit()
    {
        QuantityUnit quantityunit = new QuantityUnit();
        quantityunit.ID = Convert.ToInt32(IDTextBox.Text);
        quantityunit.Delete();

        FillGrid();
        ClearForm();
    }

    /// <summary>
    /// Hides or shows the status and language lists together around the delete popup.
    /// </summary>
    private void ShowDropDowns(bool show)
    {
        StatusDropDownList.Visible = show;
        LanguageDropDownList.Visible = show;
    }

    /// <summary>
    /// Deletes first, then closes the popup and shows both lists again.
    /// </summary>
    protected void DeleteOKButton_Click(object sender, EventArgs e)
    {
        DeleteQuantityUnit();
        DeletePopUp.Visible = false;
        ShowDropDowns(true);
    }

    /// <summary>
    /// Closes the popup without deleting; the form keeps the selected unit.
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

    /// <summary>
    /// When a unit is selected, reloads its name and status in the newly chosen language. The grid
    /// needs no call here: Page_Load already ran FillGrid with the new posted selection before this
    /// change event fired.
    /// </summary>
    protected void LanguageDropDownList_SelectedIndexChanged(object sender, EventArgs e)
    {
        if (IDTextBox.Text != "")
        {
            QuantityUnit quantityunit = new QuantityUnit();
            quantityunit.ID = Convert.ToInt32(IDTextBox.Text);
            quantityunit.LanguageID = Convert.ToInt32(LanguageDropDownList.SelectedValue);
            quantityunit.Load();

            QuantityUnitTextBox.Text = quantityunit.QuantityUnitName;
            StatusDropDownList.SelectedValue = quantityunit.Status.ToString();
        }
    }
    #endregion
}
