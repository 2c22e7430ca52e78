/*
 * Adds a file entry for a product. It loads the product from the prod_id query value, adds a row
 * to the object set whose id comes from the ShopFileList setting, stores the product id in that
 * row, attaches the row's file to the product and returns the ids as text.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Renmenex.ContentUpdate;
using Renmenex.ContentUpdate.Templates;
using Renmenex.Shop;
using Product = Renmenex.Shop.Product;

public partial class CreateNewProductFile : System.Web.UI.Page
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
        obj.Load(Convert.ToInt32(Utility.GetSettingValue("ShopFileList")));
        Container row = obj.AddEntry();
        row.Fields["productID"].Value = prodID.ToString();

        row.ParentRelations[1].Status = RelationStatus.AutomaticallyAdd;
        product.AddFile(row.Files[1].Id);

        // The reply is the id of the row's "File" file, a literal 0 and the row's WebId, joined by
        // semicolons.
        returnLiteral.Text = row.Files["File"].Id.ToString() + ";0;" + row.WebId;
    }
    #endregion
}
