/*
 * Edits retail codes, which are decimal values. A grid lists every code, and choosing a row copies
 * its value, id and status into the form. Save writes the form as a new or existing code,
 * depending on whether IDTextBox holds an id. Delete shows a confirmation popup before removing
 * the code. Captions come from CULabelling, which must be set before the first Page_Load. The grid
 * is rebound only on the first request and after a save or delete.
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

public partial class controls_RetailcodeAdmin : System.Web.UI.UserControl
{
    #region Member
    /// <summary>
    /// Backing field for CULabelling; it is read only on the first request, by Labelling() and the
    /// status list setup.
    /// </summary>
    private Labelling mCULabelling;
    #endregion


    #region Controls
    protected ValidationSummary ValidationSummary1;
    protected HtmlGenericControl HeaderPart;
    protected Label RetailLabel;
    protected TextBox RetailTextBox;
    protected RangeValidator RetailRangeValidator;
    protected TextBox IDTextBox;
    protected Label StatusLabel;
    protected DropDownList StatusDropDownList;
    protected GridView RetailGrid;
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
    /// Setup runs once. The status values "1" and "0" are what SaveButton_Click parses and what the
    /// grid handler selects via Status.ToString().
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
    /// ShowAll lists codes of every status. DataKeyNames "ID" lets RetailGrid.SelectedValue return
    /// the row's ID.
    /// </summary>
    private void FillGrid()
    {
        RetailCodes retailcodes = new RetailCodes();
        retailcodes.ShowAll = true;
        retailcodes.Load();

        RetailGrid.DataSource = retailcodes;
        RetailGrid.DataKeyNames = new string[] { "ID" };
        RetailGrid.DataBind();
    }

    private void Labelling()
    {
        RetailLabel.Text = CULabelling.getString("RetailCodeLabel");
        HeaderPart.InnerText = CULabelling.getString("RetailCodeLabel");
        StatusLabel.Text = CULabelling.getString("StatusLabel");
        
        //GridView HeaderText Property						  		
        RetailGrid.Columns[0].HeaderText = CULabelling.getString("RetailCodeLabel");
    
        SaveButton.Text = CULabelling.getString("SaveButton");
        CancelButton.Text = CULabelling.getString("CancelButton");
        DeleteButton.Text = CULabelling.getString("DeleteButton");
        DeleteOKButton.Text = CULabelling.getString("OKButton");
        DeleteCancelButton.Text = CULabelling.getString("CancelButton");
        DeleteLiteral.Text = CULabelling.getString("DeleteLabel");
        DeleteMessage.Text = CULabelling.getString("DeleteQuestionMessage");

        // ValidationSummary's Text Property
        RetailRangeValidator.ErrorMessage = CULabelling.getString("IntValidationErrorMessage");
    }

    /// <summary>
    /// Fills the form from the chosen code. The value is shown with ToString in the current
    /// culture, so a saved 7.5 may appear as "7,5".
    /// </summary>
    protected void RetailGrid_SelectedIndexChanged(object sender, EventArgs e)
    {
        int id = Convert.ToInt32(RetailGrid.SelectedValue);

        RetailCode retailcode = new RetailCode();
        retailcode.ID = id;
        retailcode.Load();

        RetailTextBox.Text = retailcode.Retail_Code.ToString();
        IDTextBox.Text = retailcode.ID.ToString();
        StatusDropDownList.SelectedValue = retailcode.Status.ToString();
    }

    /// <summary>
    /// Convert.ToDecimal parses with the current culture, the same culture that the grid handler
    /// used to format the value. Non-numeric text throws FormatException at this line.
    /// </summary>
    protected void SaveButton_Click(object sender, EventArgs e)
    {
        RetailCode retail = new RetailCode();
        retail.Retail_Code = Convert.ToDecimal(RetailTextBox.Text);
        retail.Status = Convert.ToInt32(StatusDropDownList.SelectedValue);

        // An id from a previous grid selection makes this save target that code; an empty box
        // leaves ID unset.
        if (IDTextBox.Text != "") { retail.ID = Convert.ToInt32(IDTextBox.Text); }

        retail.Save();

        // The grid is rebound so it shows the change, then the form is emptied so the next save
        // has no id.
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

        RetailTextBox.Text = "";
    }

    /// <summary>
    /// The popup opens only when a code is selected. The status list is hidden while it shows.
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
    /// IDTextBox was checked as non-empty in DeleteButton_Click before this could run.
    /// </summary>
    private void DeleteRetailcode()
    {
        RetailCode retail = new RetailCode();
        retail.ID = Convert.ToInt32(IDTextBox.Text);
        retail.Delete();

        FillGrid();
        ClearForm();
    }

    /// <summary>
    /// Only the status list is toggled around the popup.
    /// </summary>
    private void ShowDropDowns(bool show)
    {
        StatusDropDownList.Visible = show;
    }

    /// <summary>
    /// Deletes first, then closes the popup and restores the status list.
    /// </summary>
    protected void DeleteOKButton_Click(object sender, EventArgs e)
    {
        DeleteRetailcode();
        DeletePopUp.Visible = false;
        ShowDropDowns(true);
    }

    /// <summary>
    /// Closes the popup without deleting; the selection stays in the form.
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
