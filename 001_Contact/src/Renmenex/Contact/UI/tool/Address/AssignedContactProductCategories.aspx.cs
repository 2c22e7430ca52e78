using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using Renmenex.ContentUpdate;
using System.Linq;

namespace Renmenex.Contact.UI.tool.Address
{
    /// <summary>
    /// Summary description for AssignedContactProductCategories
    /// </summary>
    public partial class AssignedContactProductCategories : System.Web.UI.Page
    {
        /// <summary>
        /// Used to retrieve product category data
        /// </summary>
        private Contact currentContact;

        protected void Page_Load(object sender, EventArgs e)
        {
            //if this is the first time we have fetched data for the page
            if (!IsPostBack)
            {
                //create instances of supporting classes
                currentContact = new Contact(Request.QueryString["cid"]);

                //if an add action has been requested
                if (Request.QueryString["add"] != null)
                {
                    //add the requested category to the contact
                    currentContact.AddShopCategory(Convert.ToInt32(Request.QueryString["add"]));
                }

                //if a remove action has been requested
                if (Request.QueryString["rem"] != null)
                {
                    //remove the requested category from the contact
                    currentContact.RemoveShopCategory(Convert.ToInt32(Request.QueryString["rem"]));
                }

                //retrieve/update the listed data
                BindList();
            }
        }

        /// <summary>
        /// Binds the page's repeater to the list of top-level shop categories
        /// </summary>
        private void BindList()
        {
            //create a category object to retrieve shop categories from
            Renmenex.Shop.Category category = new Renmenex.Shop.Category();

            //ensure the category is of the correct language
            category.LanguageID = int.Parse(Request.QueryString["lang"]);
            //ensure the category is one of the top-level
            category.ID = 0;

            //since we are not looking for one target
            //  category in particular, simply load the categories

            //fetch a complete list of shop categories to display
            category.Load();

            //bind the returned categories to the page's data source
            RemovableCatRepeater.DataSource = category.Categories;
            RemovableCatRepeater.DataBind();
        }

        /// <summary>
        /// Serves as the delegate method for a run item data being bound
        /// </summary>
        /// <param name="sender">the UI element raising the binding event</param>
        /// <param name="e">event data (item type, item, etc.)</param>
        protected void BindRemovableCategories(object sender, RepeaterItemEventArgs e)
        {
            if (e.Item.ItemType == ListItemType.AlternatingItem ||
                e.Item.ItemType == ListItemType.Item)
            {
                //cast the repeater item's data item into shop category instance
                Renmenex.Shop.Category category = (Renmenex.Shop.Category)e.Item.DataItem;

                if (e.Item.FindControl("CatLabel") != null)
                {
                    HtmlGenericControl label = (HtmlGenericControl)e.Item.FindControl("CatLabel");

                    //update the category label
                    label.InnerText = category.Name;

                    Repeater addableCatRepeater = (Repeater)e.Item.FindControl("AddableCatRepeater");

                    Renmenex.Shop.Categories childCategories = currentContact.GetShopCategories(category.ID, category.LanguageID);

                    if (childCategories.Count > 0)
                    {
                        addableCatRepeater.DataSource = childCategories;
                        addableCatRepeater.DataBind();
                    }
                    else
                    {
                        addableCatRepeater.Visible = false;
                        e.Item.Visible = false;
                    }
                }
                else
                {
                    //retrieve the anchor for specifying this category for removal
                    HtmlAnchor addAnchor = (HtmlAnchor)e.Item.FindControl("CatLink");

                    //specify the reference for removing the category
                    addAnchor.HRef = Request.Url.AbsolutePath + "?cid=" + Request.QueryString["cid"] + "&" + "rem=" + category.ID + "&" + "lang=" + Request.QueryString["lang"];

                    //update the anchor's display text to reflect the category
                    addAnchor.InnerText = category.Name;
                }
            }
        }
    }
}
