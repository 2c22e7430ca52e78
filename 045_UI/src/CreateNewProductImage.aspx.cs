/*
 * Adds an image entry for a product. It loads the product from prod_id, adds a row to the object
 * set named by the ShopImageList setting, attaches the row's image to the product and writes the
 * ids back.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Renmenex.ContentUpdate;
using Renmenex.ContentUpdate.Templates;
using Renmenex.Shop;
using Product = Renmenex.Shop.Product;

public partial class CreateNewProductImage : System.Web.UI.Page
{
    #region Controls
    protected Literal returnLiteral;
    #endregion


    #region Methods
    protected void Page_Load(object sender, EventArgs e)
    {
        // A missing prod_id gives 0, because Convert.ToInt32 of a null string returns 0.
        int prodID = Convert.ToInt32(Request.QueryString["prod_id"]);

        Product product = new Product();
        product.ID = prodID;
        product.Load();

        ObjectSet obj = new ObjectSet();
        obj.Load(Convert.ToInt32(Utility.GetSettingValue("ShopImageList")));
        // Unlike the file page, no productID field is written into the new row.
        Container row = obj.AddEntry();
        row.ParentRelations[1].Status = RelationStatus.AutomaticallyAdd;
        product.AddImage(row.Images[1].Id);

        // The reply is the "Image" image id, a literal 0 and the row's WebId, joined by
        // semicolons.
        returnLiteral.Text = row.Images["Image"].Id.ToString() + ";0;" + row.WebId;
    }
    #endregion
}
