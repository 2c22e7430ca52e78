/*
 * Shows the product's category links as two checkbox trees and writes them back. Reload builds
 * each tree recursively from parent 0 and checks every node whose category id is among the
 * product's links of that kind. Save needs a stored product. For each tree it deletes the
 * product's links of that switch type and creates one link per checked node: switch 1 for product
 * categories and 2 for accessory categories.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Web.UI;
using System.Web.UI.WebControls;
using Renmenex.Product;

namespace Renmenex.ProductAdmin
{
    /// <summary>
    /// Sub tab 7 of ProductDetails (controls/pd_Categories.ascx): the product's product categories and accessory
    /// categories, checked in the two category trees. Saving replaces the product's links of each kind
    /// (product_accessories_switch 1 and 2).
    /// </summary>
    public class pd_Categories : UserControl, ICooperate
    {
        protected Literal ltCategoryProduct;
        protected TreeView trvCategories;
        protected Literal ltCategoryAccessories;
        protected TreeView trvCategoriesAccessories;

        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
            {
                Renmenex.Labelling.Labelling CULabelling = new Renmenex.Labelling.Labelling(Renmenex.ContentUpdate.Identity.UILanguageId);
                ltCategoryProduct.Text = CULabelling.getString("PROD_CategoryProduct");
                ltCategoryAccessories.Text = CULabelling.getString("PROD_CategoryAccessories");
                Reload();
            }
        }

        public bool Clear()
        {
            // The checked nodes are copied to a list first, because unchecking a node changes the
            // CheckedNodes collection the loop walks.
            foreach (TreeNode node in trvCategories.CheckedNodes.Cast<TreeNode>().ToList())
                node.Checked = false;
            foreach (TreeNode node in trvCategoriesAccessories.CheckedNodes.Cast<TreeNode>().ToList())
                node.Checked = false;
            return true;
        }

        public bool Save()
        {
            int productId = ((ProductDetails)this.Page)._ProductId;
            // Without a stored product there is nothing to link to, so saving reports failure.
            if (productId <= 0)
                return false;
            // Because of &&, the accessory links are left untouched when saving the product
            // category links fails.
            return SaveLinks(productId, 1, trvCategories) && SaveLinks(productId, 2, trvCategoriesAccessories);
        }

        public bool Reload()
        {
            int productId = ((ProductDetails)this.Page)._ProductId;
            Model_PROD_base_Product_Category links = new Model_PROD_base_Product_Category();
            Model_PROD_base_Category categories = new Model_PROD_base_Category();
            // The language is set on the category model before its lookup methods are passed to
            // AddNodes as delegates.
            categories.__fk_language_id = ((ProductDetails)this.Page)._LanguageID;

            trvCategories.Nodes.Clear();
            // The linked ids are kept as strings because tree node values are strings.
            AddNodes(trvCategories.Nodes, 0, categories._GetProductCategories, Ids(links._GetProductCategoryByProductID(productId)));
            trvCategoriesAccessories.Nodes.Clear();
            AddNodes(trvCategoriesAccessories.Nodes, 0, categories._GetAccessoriesCategories, Ids(links._GetAccessoriesCategoryByProductID(productId)));
            trvCategories.ExpandAll();
            trvCategoriesAccessories.ExpandAll();
            return true;
        }

        public bool IsValidate()
        {
            return true;
        }

        private bool SaveLinks(int productId, int switchType, TreeView tree)
        {
            // Links of this switch type are removed first, so a category that was unchecked loses
            // its link; links of the other switch type stay.
            bool ret = new Model_PROD_base_Product_Category()._DeleteByProductID(productId, switchType);
            int userId = Utility.GetLoginUserID(Request);
            foreach (TreeNode node in tree.CheckedNodes.Cast<TreeNode>().ToList())
            {
                Model_PROD_base_Product_Category link = new Model_PROD_base_Product_Category();
                link.__fk_PROD_base_Product_id = productId;
                link.__fk_PROD_base_Category_id = Utility.ToInt32(node.Value);
                link.__product_accessories_switch = switchType;
                link.__active = true;
                link.__fk_Contact_Id_Created = userId;
                link.__fk_Contact_Id_Modified = userId;
                // Calling _Create before && ret gives every checked node its create call even
                // after an earlier failure. For example, if the delete succeeds and the second of
                // three creates fails, all three are still tried and the method returns false.
                ret = link._Create() && ret;
            }
            return ret;
        }

        private static HashSet<string> Ids(DataTable links)
        {
            HashSet<string> ids = new HashSet<string>();
            // Duplicate links to one category collapse into a single entry.
            foreach (DataRow row in links.Rows)
                ids.Add(Utility.ToString(row["fk_PROD_base_Category_id"]));
            return ids;
        }

        /// <summary>The children of parentId as nodes, each checked when the product is linked to it.</summary>
        private static void AddNodes(TreeNodeCollection nodes, int parentId, Func<int, DataTable> children, HashSet<string> linked)
        {
            // Nodes are added depth first, in the row order of each lookup.
            foreach (DataRow row in children(parentId).Rows)
            {
                TreeNode node = new TreeNode(Utility.ToString(row["categoryName"]), Utility.ToString(row["PROD_base_Category_id"]));
                node.ShowCheckBox = true;
                node.Checked = linked.Contains(node.Value);
                node.SelectAction = TreeNodeSelectAction.None;
                nodes.Add(node);
                // A category is descended into only when its childs count is above 0, with its own
                // id passed as the next parent.
                if (Utility.ToInt32(row["childs"]) > 0)
                    AddNodes(node.ChildNodes, Utility.ToInt32(row["PROD_base_Category_id"]), children, linked);
            }
        }
    }
}
