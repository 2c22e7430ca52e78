/*
 * Edits the quantity-based price steps of one product, whose id comes from the prod_id query
 * parameter on every request. On the first request it applies localized texts, shows the product
 * number and description, and binds the grid of the product's quantity prices. Selecting a grid
 * row copies that entry into the text boxes and keeps its id in a hidden field. Saving builds an
 * entry from the text boxes and rebinds the grid. Deletion takes two steps: the delete button only
 * opens a confirmation panel, and its OK button removes the entry whose id the hidden field holds.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.Shop;
using Renmenex.Shop.Admin.UI;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;

namespace Renmenex.Shop.Admin.UI
{
	public class controls_ScaledPriceAdmin : System.Web.UI.UserControl
	{
	
		/// <summary>
		/// The hosting page sets this before the control loads; every label text is read from it.
		/// </summary>
		private Renmenex.Labelling.Labelling mCULabelling;

		protected HtmlGenericControl HeaderPart;
		protected HtmlInputHidden QuantityPriceID;
		protected HtmlGenericControl ArtNrLabel;
		protected HtmlGenericControl ArtNrTextLabel;
		protected HtmlGenericControl ProductLabel;
		protected HtmlGenericControl ProductTextLabel;
		protected Label QuantityLabel;
		protected TextBox QuantityTextBox;
		protected Label PriceLabel;
		protected TextBox PriceTextBox;
		protected GridView QuantityPriceGrid;
		protected Button SaveButton;
		protected Button CancelButton;
		protected Button DeleteButton;
		protected HtmlGenericControl DeletePopUp;
		protected Literal DeleteLiteral;
		protected ImageButton DeleteClose;
		protected Literal DeleteMessage;
		protected Button DeleteOKButton;
		protected Button DeleteCancelButton;

		public Renmenex.Labelling.Labelling CULabelling
		{
			get { return mCULabelling; }
			set { mCULabelling = value; }
		}
		
		protected void Page_Load(object sender, EventArgs e)
		{
      // Texts, product details and grid are set only on the first request. On postbacks the save
      // and delete handlers rebind the grid themselves.
      if (!IsPostBack)
      {
        Labelling();

				if (Request.QueryString["prod_id"] != "")
        {
          Product prod = new Product();
          // A missing prod_id is null, so it passes the empty check and converts to 0.
          prod.ID = Convert.ToInt32(Request.QueryString["prod_id"]);
          prod.Load();

          InitGrid();

          ArtNrTextLabel.InnerText = prod.Nr;
          ProductTextLabel.InnerText = prod.Description1;
        }
      }
		}

    private void Labelling()
    {
      ArtNrLabel.InnerText = CULabelling.getString("ArtNrLabel");
      ProductLabel.InnerText = CULabelling.getString("ProductLabel");
      QuantityLabel.Text = CULabelling.getString("QuantityLabel");
      PriceLabel.Text = CULabelling.getString("PriceLabel");
      SaveButton.Text = CULabelling.getString("SaveButton");
      CancelButton.Text = CULabelling.getString("CancelButton");
      DeleteButton.Text = CULabelling.getString("DeleteButton");
      DeleteOKButton.Text = CULabelling.getString("OKButton");
      DeleteCancelButton.Text = CULabelling.getString("CancelButton");
      DeleteLiteral.Text = CULabelling.getString("DeleteLabel");
      DeleteMessage.Text = CULabelling.getString("DeleteQuestionMessage");

      // These indexes assume the grid's first column holds quantities and the second holds prices.
      QuantityPriceGrid.Columns[0].HeaderText = CULabelling.getString("QuantityLabel");
      QuantityPriceGrid.Columns[1].HeaderText = CULabelling.getString("PriceLabel");

      HeaderPart.InnerText = CULabelling.getString("ScalePriceLabel");
    }

    /// <summary>
    /// The product is reloaded from the query-string id on each call, so the grid shows entries
    /// saved or deleted in the same request. The ID data key makes SelectedValue return an entry's
    /// ID.
    /// </summary>
    private void InitGrid()
    {
      Product prod = new Product();
      prod.ID = Convert.ToInt32(Request.QueryString["prod_id"]);
      prod.Load();

      QuantityPriceGrid.DataSource = prod.QuantityPrices;
      QuantityPriceGrid.DataKeyNames = new string[1] { "ID" };
      QuantityPriceGrid.DataBind();
    }

    private void ClearForm()
    {
      QuantityTextBox.Text = "";
      PriceTextBox.Text = "";
      QuantityPriceID.Value = "";
    }
    protected void SaveButton_Click(object sender, EventArgs e)
    {
      QuantityPrice qp = new QuantityPrice();
      // Both conversions throw FormatException on empty or non-numeric text. The price is parsed
      // with the current culture's decimal separator.
      qp.Price = Convert.ToDouble(PriceTextBox.Text);
      qp.Quantity = Convert.ToInt32(QuantityTextBox.Text);
      qp.ProductID = Convert.ToInt32(Request.QueryString["prod_id"]);
      qp.Save();

      // Rebinding before clearing shows the saved entry and leaves the form empty for the next
      // one.
      InitGrid();
      ClearForm();
    }
    protected void CancelButton_Click(object sender, EventArgs e)
    {
      ClearForm();
    }
    protected void DeleteButton_Click(object sender, EventArgs e)
    {
      DeletePopUp.Visible = true;
    }
    protected void QuantityPrice_SelectedIndexChanged(object sender, EventArgs e)
    {
      QuantityPrice qp = new QuantityPrice();
      // SelectedValue is the ID data key set in InitGrid. The hidden field keeps it across
      // postbacks so the delete confirmation knows which entry to remove.
      qp.ID = Convert.ToInt32(QuantityPriceGrid.SelectedValue);
      qp.Load();

      QuantityTextBox.Text = qp.Quantity.ToString();
      PriceTextBox.Text = qp.Price.ToString();
      QuantityPriceID.Value = qp.ID.ToString();
    }
    protected void DeleteOKButton_Click(object sender, EventArgs e)
    {
      // With no row selected there is nothing to delete, so the confirmation panel is simply
      // closed.
      if (String.IsNullOrEmpty(QuantityPriceID.Value))
      {
        DeletePopUp.Visible = false;
        return;
      }
      QuantityPrice qp = new QuantityPrice();
      qp.ID = Convert.ToInt32(QuantityPriceID.Value);
      qp.Delete();
      DeletePopUp.Visible = false;
      InitGrid();
    }
    protected void DeleteCancelButton_Click(object sender, EventArgs e)
    {
      DeletePopUp.Visible = false;
    }
    protected void CloseDeletePopup_Click(object sender, System.Web.UI.ImageClickEventArgs e)
    {
      DeletePopUp.Visible = false;
    }
  }
}
