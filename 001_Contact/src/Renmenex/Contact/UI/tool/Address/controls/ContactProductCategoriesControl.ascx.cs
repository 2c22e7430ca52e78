/*
 * Builds a product category picker for one contact, with text in the current UI language. On first
 * load it sets the headings, binds the top-level categories of a root category whose ID is 0 to
 * AddableCatRepeater, and writes the contact id and language into literals, including a link to
 * AssignedContactProductCategories.aspx. BindCategories fills each repeater item, showing a
 * category as a heading or as a link that calls the client-side AddCategory with the category ID.
 * It also binds the item's child categories to any nested AddableCatRepeater the template holds.
 */
namespace Renmenex.Contact.UI.tool.Address.controls
{
    using System;
    using System.Web;
    using System.Security.Cryptography;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;

    using Renmenex.ContentUpdate;
    using Renmenex.Utility;

    using Renmenex.Shop;
    using Renmenex.Labelling;

    public partial class ContactProductCategoriesControl : System.Web.UI.UserControl
    {
        /// <summary>
        /// Page_Load creates this on every request, before Labelling reads from it.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;

        protected void Page_Load(object sender, System.EventArgs e)
        {
            CULabelling = new Renmenex.Labelling.Labelling(Identity.UILanguageId);

            if (!this.IsPostBack)
            {
                this.Labelling();
                this.BindList();

                // The contactid query value is URL-escaped, and a missing value becomes an empty
                // string.
                FrameSrc.Text = "AssignedContactProductCategories.aspx?cid=" + Uri.EscapeDataString(Request.QueryString["contactid"] ?? string.Empty) + "&lang=" + Identity.UILanguageId;
                languageliteral.Text = Identity.UILanguageId.ToString();
                // The raw query value is HTML-encoded because it is written into the page markup.
                contactidliteral.Text = HttpUtility.HtmlEncode(Request.QueryString["contactid"]);
            }
        }

        protected void BindCategories(object sender, RepeaterItemEventArgs e)
        {
            // Only data items carry a Category; header, footer and separator items are skipped.
            if (e.Item.ItemType == ListItemType.AlternatingItem || e.Item.ItemType == ListItemType.Item)
            {
                Category cat = (Category)e.Item.DataItem;
                Boolean isLabel = false;

                // The item template decides the form: CatLabel gives a plain heading; otherwise
                // CatAddLink is assumed to exist.
                if (e.Item.FindControl("CatLabel") != null)
                {
                    HtmlGenericControl catLabel = (HtmlGenericControl)e.Item.FindControl("CatLabel");
                    catLabel.InnerText = cat.Name;
                    isLabel = true;
                }
                else
                {
                    HtmlAnchor catAddLink = (HtmlAnchor)e.Item.FindControl("CatAddLink");
                    catAddLink.InnerText = cat.Name;
                    catAddLink.HRef = "javascript:AddCategory('" + cat.ID + "')";
                }

                if (e.Item.FindControl("AddableCatRepeater") != null)
                {
                    Repeater addableCatRepeater = (Repeater)e.Item.FindControl("AddableCatRepeater");
                    if (cat.Categories.Count > 0)
                    {
                        addableCatRepeater.DataSource = cat.Categories;
                        addableCatRepeater.DataBind();
                    }
                    else
                    {
                        // A heading with no child categories is hidden entirely, while a link
                        // without children stays visible so it can still be added.
                        addableCatRepeater.Visible = false;
                        if (isLabel)
                        {
                            e.Item.Visible = false;
                        }
                    }
                }
            }
        }

        private void BindList()
        {
            Category cat = new Category();
            cat.ID = 0;
            cat.LanguageID = Renmenex.ContentUpdate.Identity.UILanguageId;
            this.AddableCatRepeater.DataSource = cat.Categories;
            AddableCatRepeater.DataBind();
        }

        private void Labelling()
        {
            AddKatTitle.InnerText = CULabelling.getString("AllCategoriesLabel");
            TitleLabel.InnerText = CULabelling.getString("CategoriesLabel");
            RemoveKatTitle.InnerText = CULabelling.getString("AssignedCategoriesLabel");
        }
    }
}
