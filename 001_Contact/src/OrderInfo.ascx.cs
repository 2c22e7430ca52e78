/*
 * Lists the orders of the contact given by the ContactID query value and opens an
 * OrderProductsEditor for either a new order or the selected one. The ContactID query value is
 * required: without it, Page_Load throws on ToString. Texts and grid binding happen only on the
 * first request. Row binding formats each order's date and total, reading the rows back from
 * Contact.Orders by row index.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Data.SqlClient;
using Renmenex.Labelling;
using Renmenex.Shop;
using Renmenex.Contact;
using Renmenex.ContentUpdate;
using Renmenex.Contact.UI.Controls;

public partial class Activity_infocontrols_OrderInfo : System.Web.UI.UserControl
{
    protected Renmenex.Labelling.Labelling CULabelling;
    protected Customer Contact;
    protected string ContactID;
    int MaskLanguage;
    
    protected void Page_Load(object sender, EventArgs e)
    {
        MaskLanguage = 0;
        try
        {
            MaskLanguage = Identity.UILanguageId;
        }
        catch { }

        CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
        this.Contact = new Customer();
        this.ContactID = this.Page.Request.QueryString["ContactID"].ToString();
        // Product language is fixed to 0 on every request. The editor stays hidden until an order
        // is chosen or a new one is started.
        OrderProducts1.LanguageIDValue = "0";
        if (!IsPostBack)
        {
            OrderProducts1.Visible = false;
            Labelling();
            BoundOrderGrid();
        }
    }

    private void Labelling()
    {
        TitleLabel.InnerText = CULabelling.getString("OrderOverviewLabel");
        OrderGrid.Columns[0].HeaderText = CULabelling.getString("OrderNumberLabel");
        OrderGrid.Columns[1].HeaderText = CULabelling.getString("OrderLabel");
        OrderGrid.Columns[2].HeaderText = CULabelling.getString("DateLabel");
        OrderGrid.Columns[3].HeaderText = CULabelling.getString("PriceLabel");
        OrderGrid.Columns[4].HeaderText = "";
        NewImageButton.AlternateText = CULabelling.getString("NewEntryButton");
    }

    /// <summary>
    /// Loads the contact through the base Contact type and binds its Orders list, keyed by OrderID
    /// so that SelectedValue yields the order id.
    /// </summary>
    private void BoundOrderGrid()
    {
        ((Renmenex.Contact.Contact)this.Contact).Load(ContactID);

        this.OrderGrid.DataSource = this.Contact.Orders;
        this.OrderGrid.DataKeyNames = new string[] { "OrderID" };
        this.OrderGrid.DataBind();
    }

    protected void OrderGrid_RowDataBound(object sender, GridViewRowEventArgs e)
    {
        int index = e.Row.RowIndex;

        // Only data rows have a DataItemIndex above -1. RowIndex is used to index Contact.Orders,
        // which relies on the grid rows matching the list one to one.
        if (e.Row.DataItemIndex > -1)
        {
            // The stored date is parsed with Order.OrderDateFormat in the invariant culture and
            // shown as a short date in the current culture. The total with the pattern
            // ###,###,###.00 turns 1234.5 into 1,234.50 in an English culture, and 0.5 into .50.
            e.Row.Cells[2].Text = DateTime.ParseExact(Contact.Orders[index].OrderDate, Renmenex.Shop.Order.OrderDateFormat, System.Globalization.CultureInfo.InvariantCulture).ToShortDateString();
            e.Row.Cells[3].Text = Contact.Orders[index].GrandTotalInclTax.ToString("###,###,###.00");
        }
    }

    protected void NewImageButton_Click(object sender, ImageClickEventArgs e)
    {
        // The value 0 is passed for a new order, while a selected grid row passes its OrderID.
        OrderProducts1.OrderIDValue = "0";
        OrderProducts1.Visible = true;
    }

    protected void OrderGrid_SelectedIndexChanged(object sender, EventArgs e)
    {
        OrderProducts1.OrderIDValue = OrderGrid.SelectedValue.ToString();
        OrderProducts1.Visible = true;
    }
}
