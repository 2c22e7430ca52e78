/*
 * Edits tax rates stored as decimal values. A grid lists every rate, choosing a row fills the
 * form, and Save writes the form as a new or existing rate depending on whether IDTextBox holds an
 * id. Delete shows a popup and only its OK button removes the rate. The grid is rebound only on
 * the first request and after a save or delete. CULabelling supplies every caption and must be set
 * before the first Page_Load.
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

public partial class controls_TaxcodeAdmin : System.Web.UI.UserControl
{
    #region Member
    /// <summary>
    /// Backing field for CULabelling; it is read only on the first request.
    /// </summary>
    private Labelling mCULabelling;
    #endregion


    #region Controls
    protected ValidationSummary ValidationSummary1;
    protected HtmlGenericControl HeaderPart;
    protected Label TaxRateLabel;
    protected TextBox TaxRateTextBox;
    protected RangeValidator TaxRangeValidator;
    protected TextBox IDTextBox;
    protected Label StatusLabel;
    protected DropDownList StatusDropDownList;
    protected GridView TaxGrid;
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
    /// Setup runs only once. The status values "1" and "0" are what SaveButton_Click parses and
    /// what the grid handler selects via Status.ToString().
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
    /// ShowAll lists rates of every status. DataKeyNames "ID" lets TaxGrid.SelectedValue return the
    /// row's ID.
    /// </summary>
    private void FillGrid()
    {
        TaxCodes taxcodes = new TaxCodes();
        taxcodes.ShowAll = true;
        taxcodes.Load();

        TaxGrid.DataSource = taxcodes;
        TaxGrid.DataKeyNames = new string[] { "ID" };
        TaxGrid.DataBind();
    }

    /// <summary>
    /// The header text uses the "MwStLabel" key, while the field label and the grid column use
    /// "TaxRateLabel".
    /// </summary>
    private void Labelling()
    {
        TaxRateLabel.Text = CULabelling.getString("TaxRateLabel");
        HeaderPart.InnerText = CULabelling.getString("MwStLabel");
        StatusLabel.Text = CULabelling.getString("StatusLabel");
        
        //GridView HeaderText Property						  		
        TaxGrid.Columns[0].HeaderText = CULabelling.getString("TaxRateLabel");
    
        SaveButton.Text = CULabelling.getString("SaveButton");
        CancelButton.Text = CULabelling.getString("CancelButton");
        DeleteButton.Text = CULabelling.getString("DeleteButton");
        DeleteOKButton.Text = CULabelling.getString("OKButton");
        DeleteCancelButton.Text = CULabelling.getString("CancelButton");
        DeleteLiteral.Text = CULabelling.getString("DeleteLabel");
        DeleteMessage.Text = CULabelling.getString("DeleteQuestionMessage");

        // ValidationSummary's Text Property
        TaxRangeValidator.ErrorMessage = CULabelling.getString("IntValidationErrorMessage");
    }

    /// <summary>
    /// Copies the chosen rate into the form. TaxRate is formatted in the current culture, which
    /// SaveButton_Click also uses to parse it back.
    /// </summary>
    protected void TaxGrid_SelectedIndexChanged(object sender, EventArgs e)
    {
        int id = Convert.ToInt32(TaxGrid.SelectedValue);

        TaxCode taxcode = new TaxCode();
        taxcode.ID = id;
        taxcode.Load();

        TaxRateTextBox.Text = taxcode.TaxRate.ToString();
        IDTextBox.Text = taxcode.ID.ToString();
        StatusDropDownList.SelectedValue = taxcode.Status.ToString();
    }

    /// <summary>
    /// Convert.ToDecimal reads the rate in the current culture, so "19.5" and "19,5" parse
    /// differently by locale. Text that cannot be parsed throws FormatException.
    /// </summary>
    protected void SaveButton_Click(object sender, EventArgs e)
    {
        TaxCode tax = new TaxCode();
        tax.TaxRate = Convert.ToDecimal(TaxRateTextBox.Text);
        tax.Status = Convert.ToInt32(StatusDropDownList.SelectedValue);

        // The ID is assigned only after a grid selection; otherwise it stays unset.
        if (IDTextBox.Text != "") { tax.ID = Convert.ToInt32(IDTextBox.Text); }

        tax.Save();

        // The grid is rebound so it shows the change, then the form is cleared so the next save
        // starts without an id.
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

        TaxRateTextBox.Text = "";
    }

    /// <summary>
    /// Without a selected rate nothing happens. Otherwise the popup opens and the status list is
    /// hidden.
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
    /// Uses the id that DeleteButton_Click checked as non-empty.
    /// </summary>
    private void DeleteTaxcode()
    {
        TaxCode tax = new TaxCode();
        tax.ID = Convert.ToInt32(IDTextBox.Text);
        tax.Delete();

        FillGrid();
        ClearForm();
    }

    private void ShowDropDowns(bool show)
    {
        StatusDropDownList.Visible = show;
    }

    /// <summary>
    /// Deletes first, then closes the popup and shows the status list again.
    /// </summary>
    protected void DeleteOKButton_Click(object sender, EventArgs e)
    {
        DeleteTaxcode();
        DeletePopUp.Visible = false;
        ShowDropDowns(true);
    }

    /// <summary>
    /// Closes the popup without deleting; the form keeps the selected rate.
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
