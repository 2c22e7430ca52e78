/*
 * Shows a contact's ordered products in a grid, with inline editing of serial, licence, comment
 * and quantity, and deletion after a confirmation panel, but only when the setting "Products" is
 * "1". Page_Load loads the customer from the ContactID query value on every request, because the
 * grid handlers that run on postbacks rebind from it. The labels and the first binding run only on
 * the first request. Editing, cancelling, updating and paging each set grid state and then rebind
 * through BoundProductGrid. Deletion spans two postbacks: RowDeleting stores the keys in hidden
 * fields, and DeleteDeleteButton_Click acts on them.
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

using Renmenex.Labelling;
using Renmenex.ContentUpdate;
using Renmenex.Shop;
using Image = System.Web.UI.WebControls.Image;


public partial class Activity_infocontrols_ProductInfo : System.Web.UI.UserControl
{
    protected Labelling CULabelling;
    protected Customer Contact;
    string ContactID;

    /// <summary>
    /// Language used for the text lookups; it stays 0 when the identity cannot supply one.
    /// </summary>
    protected int MaskLanguage;

    #region Eventhandlers

    protected void Page_Load(object sender, EventArgs e)
    {
        // The whole control stays empty unless this setting is exactly "1".
        string prod = Utility.GetSettingValue("Products");
        if (prod == "1")
        {
            MaskLanguage = 0;

            try
            {
                // If reading the UI language throws, the catch keeps the fallback of 0.
                MaskLanguage = Identity.UILanguageId;
            }
            catch
            { }

            CULabelling = new Labelling(MaskLanguage);
            Contact = new Customer();


            ContactID = this.Page.Request.QueryString["ContactID"];
            // This load runs on postbacks too, so the rebinding done by the grid handlers has the
            // order products available.
            Contact.Load(ContactID);
            Contact.DescriptionOutputLanguage = Identity.UILanguageId;

            if (!IsPostBack)
            {

                // On Info.aspx the control gets the narrower "PartL" style, and BoundProductGrid
                // limits the list to 10 products; other pages get "PartXL" and paging.
                if (Request.Path.Contains("Info.aspx"))
                {
                    ContainerDiv.Attributes.Add("class", "PartL");
                }
                else
                {
                    ContainerDiv.Attributes.Add("class", "PartXL");
                }

                ///Product PopUp
                this.OrderProducts1.LanguageIDValue = "0";
                this.OrderProducts1.OrderIDValue = "0";

                Labelling();
                BoundProductGrid();
            }

        }
    }

    #endregion

    #region Methods

    /// <summary>
    /// Weist den textlichen Daten die Texte aus der Text-Tabelle zu.
    /// </summary>
    private void Labelling()
    {
        //Titel
        TitleLink.InnerText = CULabelling.getString("ProductOverviewLabel");
        // The title links back to the activity page for the same contact, with tb=2 in the query.
        TitleLink.HRef = "../Activity.aspx?contactid=" + Request.QueryString["contactid"] + "&tb=2";

        //Auflistung gekaufter Artikel
        ProductGrid.Columns[0].HeaderText = CULabelling.getString("ArtNrLabel");         //ProductNo
        // Headers are assigned by column position, so the column order in the markup must match
        // indexes 0 to 6.
        ProductGrid.Columns[1].HeaderText = CULabelling.getString("QuantityLabel");      //Quantity
        ProductGrid.Columns[2].HeaderText = CULabelling.getString("ProductLabel");       //Produkt
        ProductGrid.Columns[3].HeaderText = "";                                          //SerialNo
        ProductGrid.Columns[4].HeaderText = CULabelling.getString("DateLabel");          //Date
        ProductGrid.Columns[5].HeaderText = CULabelling.getString("PriceLabel");         //Price
        ProductGrid.Columns[6].HeaderText = "";                                          //Editor, Delete


        DeleteTitleLabel.InnerText = CULabelling.getString("DeleteLabel");
        DeleteTextLabel.InnerHtml = CULabelling.getString("DeleteQuestionMessage");
        DeleteDeleteButton.Text = CULabelling.getString("DeleteButton");
        DeleteCancelButton.Text = CULabelling.getString("CancelButton");
        DeleteCloseImageButton.AlternateText = CULabelling.getString("CloseButton");
    }

    private void BoundProductGrid()
    {
        // The same path check as in Page_Load: Info.aspx gets at most 10 products, and other pages
        // get a paged grid.
        if (Request.Path.Contains("Info.aspx"))
        {
            Contact.MaxProducts = 10;
        }
        else
        {
            ProductGrid.AllowPaging = true;
        }

        ProductGrid.DataSource = Contact.OrderProducts;
        // The key order matters: SelectedValue gives ID, Values[1] gives ProductID and Values[2]
        // gives OrderID, which SaveRow, RowDeleting and SelectedIndexChanged rely on.
        ProductGrid.DataKeyNames = new string[] { "ID", "ProductID", "OrderID" };
        ProductGrid.DataBind();
    }

    protected void ProductGrid_RowDataBound(Object sender, GridViewRowEventArgs e)
    {
        int index = e.Row.RowIndex;
        // Header and footer rows have DataItemIndex -1, so only rows bound to a product go on.
        if (e.Row.DataItemIndex > -1)
        {
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                //Kommentar für den Kunden:
                Image CommentImage = (Image)e.Row.Cells[2].FindControl("CommentImage");
                // An empty comment hides the icon; otherwise the comment becomes the icon's
                // alternate text.
                if (Contact.OrderProducts[index].Comment != "")
                    CommentImage.AlternateText = Contact.OrderProducts[index].Comment;
                else
                    CommentImage.Visible = false;

                // The stored order date string is parsed with the shop's fixed format and the
                // invariant culture, then shown as a short date in the current culture.
                e.Row.Cells[4].Text = DateTime.ParseExact(Contact.OrderProducts[index].GetOrder().OrderDate, Renmenex.Shop.Order.OrderDateFormat, System.Globalization.CultureInfo.InvariantCulture).ToShortDateString();
                ///Status des Produktes (noch nichts gemacht, in Arbeit, geliefert etc.)
                if (Contact.OrderProducts[index].Status != 3)
                {
                    // Products whose Status is not 3 are highlighted, keeping the alternating
                    // stripes: row 0 gets "row highlightrow", row 1 gets "altrow highlightrow".
                    if (index % 2 == 0)
                    {
                        e.Row.CssClass = "row highlightrow";
                    }
                    else
                    {
                        e.Row.CssClass = "altrow highlightrow";
                    }
                }

                ///Prüfung, ob die Info-Spalte editierbar ist.
                if (e.Row.RowIndex == ProductGrid.EditIndex)
                {
                    // The editors are filled only for the row being edited, from the product at
                    // the same position.
                    Label ProductSerialLabel = (Label)e.Row.FindControl("ProductSerialLabel");
                    Label ProductLicenceLabel = (Label)e.Row.FindControl("ProductLicenceLabel");
                    Label ProductCommentLabel = (Label)e.Row.FindControl("ProductCommentLabel");
                    Label ProductAttribute3Label = (Label)e.Row.FindControl("ProductAttribute3Label");
                    Label ProductAttribute2Label = (Label)e.Row.FindControl("ProductAttribute2Label");

                    TextBox ProductSerialTextBox = (TextBox)e.Row.FindControl("ProductSerialTextBox");
                    TextBox ProductLicenceTextBox = (TextBox)e.Row.FindControl("ProductLicenceTextBox");
                    TextBox ProductCommentTextBox = (TextBox)e.Row.FindControl("ProductCommentTextBox");

                    TextBox ProductAttribute3TextBox = (TextBox)e.Row.FindControl("ProductAttribute3TextBox");
                    TextBox ProductAttribute2TextBox = (TextBox)e.Row.FindControl("ProductAttribute2TextBox");

                    ProductSerialTextBox.Text = Contact.OrderProducts[index].Serial;
                    ProductLicenceTextBox.Text = Contact.OrderProducts[index].Licence;
                    ProductCommentTextBox.Text = Contact.OrderProducts[index].Comment;

                    ProductAttribute3TextBox.Text = Contact.OrderProducts[index].Attribute3;
                    ProductAttribute2TextBox.Text = Contact.OrderProducts[index].Attribute2;

                    ProductSerialLabel.Text = CULabelling.getString("SerialLabel");  //Serial
                    ProductLicenceLabel.Text = CULabelling.getString("LicenceLabel");  //Licence
                    ProductCommentLabel.Text = CULabelling.getString("NoticeLabel");  //Comment

                    // Attribute3 is shown as the notice label plus " 2", and Attribute2 as the
                    // notice label plus " 3".
                    ProductAttribute3Label.Text = CULabelling.getString("NoticeLabel") + " 2";  ////Info3
                    ProductAttribute2Label.Text = CULabelling.getString("NoticeLabel") + " 3";  ////Info2

                    // This is set last, so the edit style replaces any highlight class set above.
                    e.Row.CssClass = "editrow";
                }
            }
        }
    }

    protected void SaveRow(GridViewRow GridRow)
    {
        // Selecting the row briefly lets SelectedValue and SelectedDataKey read this row's ID and
        // ProductID keys; the selection is cleared again at the end.
        ProductGrid.SelectedIndex = GridRow.RowIndex;

        OrderProduct Product = new OrderProduct();
        Product.ID = int.Parse(ProductGrid.SelectedValue.ToString());
        Product.ProductID = Convert.ToInt32(ProductGrid.SelectedDataKey.Values[1]);
        // The product is reloaded before the edited fields are written over it, so the fields not
        // edited here keep their stored values.
        Product.Load();
        Product.Comment = ((TextBox)GridRow.FindControl("ProductCommentTextBox")).Text;
        Product.Serial = ((TextBox)GridRow.FindControl("ProductSerialTextBox")).Text;
        Product.Licence = ((TextBox)GridRow.FindControl("ProductLicenceTextBox")).Text;
        // int.Parse throws if the quantity box is not a whole number, and the product is then not
        // updated.
        Product.SetQuantity(int.Parse(((TextBox)GridRow.FindControl("QuantityTextBox")).Text));

        // Status 3 is the value that RowDataBound leaves without a highlight, so a saved row loses
        // its highlight after the rebind.
        Product.Status = 3;
        Product.UpdateProduct();

        ProductGrid.SelectedIndex = -1;
    }

    #endregion

    #region Eventhandler Für Grid Operationen

    protected void ProductGrid_RowEditing(object sender, GridViewEditEventArgs e)
    {
        // Rebinding after the new EditIndex is set makes the grid render that row with its edit
        // template.
        ProductGrid.EditIndex = e.NewEditIndex;

        BoundProductGrid();
    }

    protected void ProductGrid_RowCancelingEdit(object sender, GridViewCancelEditEventArgs e)
    {
        ProductGrid.EditIndex = -1;

        BoundProductGrid();
    }

    protected void ProductGrid_RowUpdating(object sender, GridViewUpdateEventArgs e)
    {
        // The row must be saved while EditIndex still points to it; resetting the index first
        // would lose the row.
        SaveRow(ProductGrid.Rows[ProductGrid.EditIndex]);
        ProductGrid.EditIndex = -1;

        BoundProductGrid();
    }

    protected void ProductGrid_SelectedIndexChanged(object sender, EventArgs e)
    {
        // Passes the selected row's OrderID key (index 2) to the order products control.
        this.OrderProducts1.OrderIDValue = ProductGrid.DataKeys[ProductGrid.SelectedRow.RowIndex].Values[2].ToString();
    }

    protected void ProductGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
    {
        ProductGrid.PageIndex = e.NewPageIndex;

        BoundProductGrid();
    }

    protected void ProductGrid_RowDeleting(object sender, GridViewDeleteEventArgs e)
    {
        // Nothing is deleted yet: the row's product ID and order ID go into hidden fields, and the
        // confirmation panel is shown.
        ProductGrid.SelectedIndex = e.RowIndex;

        DeletePanel.Visible = true;
        productid.Value = ProductGrid.SelectedValue.ToString();
        orderid.Value = ProductGrid.SelectedDataKey.Values[2].ToString();
        ProductGrid.SelectedIndex = -1;
    }

    protected void DeleteDeleteButton_Click(object sender, EventArgs e)
    {
        OrderProduct Product = new OrderProduct();
        Product.ID = int.Parse(productid.Value);
        // Only the product ID from the hidden field is needed to delete the row.
        Product.DeleteProduct();

        Order ord = new Order(int.Parse(orderid.Value));
        // When the deleted product was the last one in its order, the now empty order is deleted
        // too.
        if (ord.OrderProducts.Count == 0)
            ord.Delete();

        BoundProductGrid();

        DeletePanel.Visible = false;
    }

    protected void DeleteCancelButton_Click(object sender, EventArgs e)
    {
        DeletePanel.Visible = false;
    }

    #endregion
}
