using System;
using System.Net;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>045's popups that give a shop product a new image or file (ShopAdmin/CreateNewProductImage.aspx and
    /// CreateNewProductFile.aspx): each adds an entry to the CU list its setting names (ShopImageList 4501,
    /// ShopFileList 4504 of the seed) and links the entry's image or file to the product.</summary>
    public class Part_045_ProductFiles_Tests
    {
        const string Shop = "ContentUpdate/tool/ShopAdmin/";

        [Fact]
        public void ANewImageAndANewFileAreListEntriesLinkedToTheProduct()
        {
            using (var client = Admin())
            {
                string[] image = Html(client.GetAsync(Shop + "CreateNewProductImage.aspx?prod_id=1").Result).Trim().Split(';');
                Assert.Equal("Image|6", ScalarP("SELECT objname || '|' || obj_class_id FROM OBJ WHERE obj_id = @p0", int.Parse(image[0])));
                Assert.Equal(1L, Convert.ToInt64(ScalarP("SELECT COUNT(*) FROM SHOP_PRODUCT_IMAGE WHERE product_id = 1 AND obj_id = @p0", int.Parse(image[0]))));
                Assert.Equal("0", image[1]);

                string[] file = Html(client.GetAsync(Shop + "CreateNewProductFile.aspx?prod_id=1").Result).Trim().Split(';');
                Assert.Equal("File|9", ScalarP("SELECT objname || '|' || obj_class_id FROM OBJ WHERE obj_id = @p0", int.Parse(file[0])));
                Assert.Equal(1L, Convert.ToInt64(ScalarP("SELECT COUNT(*) FROM SHOP_PRODUCT_FILE WHERE product_id = 1 AND obj_id = @p0", int.Parse(file[0]))));
                // the new entry of the file list names its product
                Assert.Equal("1", Convert.ToString(ScalarP("SELECT v.[value] FROM OBJ_RELATIONS r JOIN OBJ f ON f.obj_id = r.child_obj_id AND f.objname = 'productID' " +
                    "JOIN OBJ_PROP_VALUE v ON v.obj_id = f.obj_id WHERE r.parent_obj_id = (SELECT parent_obj_id FROM OBJ_RELATIONS WHERE child_obj_id = @p0 AND type = 1)", int.Parse(file[0]))));

                // a product id that is no number is refused
                Assert.Equal(HttpStatusCode.InternalServerError, client.GetAsync(Shop + "CreateNewProductImage.aspx?prod_id=x").Result.StatusCode);
            }
        }
    }
}
