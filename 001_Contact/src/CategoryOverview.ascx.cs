/*
 * Shows a category tree in nested repeaters, where each category row can carry a checkbox, a
 * select button, or neither. The product's current category IDs are kept in a hidden input as a
 * '?'-delimited string such as "?3?7?", which survives postbacks. InitCategoryList fills that
 * string, then binds the top-level categories. The item handler uses the string to tick boxes and
 * binds each item's child repeater. A select-button click writes the chosen category into controls
 * of the parent page, whose IDs come from the CustomAttributes string.
 */
#region Using directives

using System;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.ContentUpdate;
using Renmenex.Shop;
using Renmenex.Contact;
using Renmenex.Contact.UI.Controls;
using Category = Renmenex.Shop.Category;
using Product = Renmenex.Shop.Product;

#endregion

public class infocontrols_CategoryOverview : System.Web.UI.UserControl
{
    /// <summary>
    /// Backed by ViewState, so it survives postbacks, and reads as -1 when unset, which
    /// InitCategoryList and the data-binding handler take to mean there is no product.
    /// </summary>
    public int ProductID
    {
        get
        {
            if (this.ViewState["ProductID"] != null)
            {
                return (int)this.ViewState["ProductID"];
            }
            return -1;
        }
        set
        {
            this.ViewState.Add("ProductID", value);
        }
    }

    /// <summary>
    /// Also returns -1 when unset; InitCategoryList then falls back to MaskLanguage.
    /// </summary>
    public int LanguageID
    {
        get
        {
            if (this.ViewState["LanguageID"] != null)
            {
                return (int)this.ViewState["LanguageID"];
            }
            return -1;
        }
        set
        {
            this.ViewState.Add("LanguageID", value);
        }
    }

    /// <summary>
    /// Trims the outer delimiters and then splits, so "?3?7?" becomes "3?7" and then ["3","7"]; a
    /// value that is empty or only "?" gives an empty array.
    /// </summary>
    public string[] SelectedCatIDs
    {
        get
        {
            if (SelectedValues.Value.Trim(sep).Length > 0)
            {
                return SelectedValues.Value.Trim(sep).Split(sep);
            }
            return new string[0];
        }
        set
        {
            SelectedValues.Value = "";
        }
    }

    public bool EnableSearch
    {
        get
        {
            if (this.ViewState["EnableSearch"] != null)
            {
                return (Boolean.Parse(this.ViewState["EnableSearch"].ToString()));
            }
            return false;
        }
        set
        {
            this.ViewState.Add("EnableSearch", value);
            mEnableSearch = value;
        }
    }

    /// <summary>
    /// A semicolon-separated list of control IDs that RepeaterCommand looks up in the parent
    /// control; it is write-only and is read back from ViewState.
    /// </summary>
    public string CustomAttributes
    {
        set
        {
            this.ViewState.Add("CustomAttributes", value);
        }
    }

    public bool AddCatToProduct
    {
        get
        {
            if (this.ViewState["AddCatToProduct"] != null)
            {
                return (Boolean.Parse(this.ViewState["AddCatToProduct"].ToString()));
            }
            return false;
        }
        set
        {
            this.ViewState.Add("AddCatToProduct", value);
            mAddCatToProduct = value;
        }
    }

    public bool SelectParentCategory
    {
        get
        {
            if (this.ViewState["SelectParentCategory"] != null)
            {
                return (Convert.ToBoolean(this.ViewState["SelectParentCategory"]));
            }
            return false;
        }
        set
        {
            this.ViewState.Add("SelectParentCategory", value);
            mSelectParentCategory = value;
        }
    }

    public bool SelectEditCategory
    {
        get
        {
            if (this.ViewState["SelectEditCategory"] != null)
            {
                return (Convert.ToBoolean(this.ViewState["SelectEditCategory"]));
            }
            return false;
        }
        set
        {
            this.ViewState.Add("SelectEditCategory", value);
            mSelectEditCategory = true;
        }
    }

    protected Renmenex.Labelling.Labelling CULabelling;
    protected string MaskLanguage;
    private bool mEnableSearch;
    private bool mSelectParentCategory;
    private bool mSelectEditCategory;
    private bool mAddCatToProduct;
    /// <summary>
    /// Caches the product loaded in CategoryRepeater_DataBinding, so the product is loaded at most
    /// once for each instance of the control.
    /// </summary>
    Renmenex.Shop.Product p;
    private string[] mCustomAttributes;
    protected Literal ScriptLiteral;
    protected Repeater CatR;
    /// <summary>
    /// Holds the delimited list of selected category IDs; because Page_Load publishes its client
    /// ID, client script can find this field and change it.
    /// </summary>
    protected HtmlInputHidden SelectedValues;

    protected void Page_Load(object sender, EventArgs e)
    {
        // Defaults to "0" because reading the UI language can throw, and the empty catch keeps
        // that default.
        MaskLanguage = "0";
        try
        {
            MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId.ToString();
        }
        catch { }
        CULabelling = new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));
        // Puts the hidden field's client-side ID into the markup so that script can locate it.
        ScriptLiteral.Text = SelectedValues.ClientID;
    }
    public void InitCategoryList()
    {
        // Builds "?" followed by "ID?" for each category, so categories 3 and 7 give "?3?7?".
        if (ProductID > -1)
        {
            Product pt = new Product();
            pt.ID = ProductID;
            pt.Load();
            if (pt.Categories.Count > 0)
            {
                SelectedValues.Value = "?";
                for (int i = 0; i < pt.Categories.Count; i++)
                {
                    SelectedValues.Value += pt.Categories[i].ID.ToString() + "?";
                }
            }
        }

        // The category with ID 0 serves as the root, and its Categories become the top level of
        // the tree.
        Category parentcat = new Category();
        parentcat.ID = 0;
        if (LanguageID > -1)
        {
            parentcat.LanguageID = LanguageID;
        }
        else
        {
            parentcat.LanguageID = Convert.ToInt32(MaskLanguage);
        }
        CatR.DataSource = parentcat.Categories;
        CatR.DataBind(); 
    }

    protected void CategoryRepeater_ItemDataBound(Object sender, RepeaterItemEventArgs e)
    {
        if (e.Item.ItemType == ListItemType.AlternatingItem || e.Item.ItemType == ListItemType.Item)
        {
            Literal CategoryLiteral  = (Literal)e.Item.FindControl("CategoryLiteral");
            Repeater tempRepeater    = (Repeater)e.Item.FindControl("CatR");
            CheckBox SelBox          = (CheckBox)e.Item.FindControl("SelBox");
            ImageButton SelBut       = (ImageButton)e.Item.FindControl("SelBut");
            Category cat             = (Category)e.Item.DataItem;

            SelBut.CommandArgument = cat.ID.ToString();
            CategoryLiteral.Text   = cat.Name;


            // Matching "?ID?" with a delimiter on both sides keeps ID 7 from matching inside
            // "?17?".
            if (AddCatToProduct)
            {
                if (SelectedValues.Value.Contains(sep[0].ToString() + cat.ID + sep[0].ToString()))
                {
                    SelBox.Checked = true;
                }
            }
            else
            {
                SelBox.Visible = false;
                SelBut.Visible = false;
            }





            // This block runs after the one above, so in search or add mode the checkbox is always
            // shown and the button hidden, and Checked is recomputed from the hidden field.
            if (EnableSearch || AddCatToProduct)
            {
                // Wires a client-side SetCategory call with this category's ID, presumably so the
                // hidden field can be updated without a postback.
                SelBox.InputAttributes.Add("onclick", "SetCategory('" + cat.ID + "')");
                SelBox.Visible = true;
                SelBut.Visible = false;
                SelBox.Checked = SelectedValues.Value.Contains("?" + cat.ID + "?");
            }

            // Runs last, so either select mode shows the button again, even after the block above
            // hid it.
            if (SelectParentCategory || SelectEditCategory)
            {
                SelBut.Visible = true;
            }

            // Binds the item's nested CatR to its subcategories and hides that repeater for leaf
            // categories, so each bound item adds the next level below it.
            if (cat.Categories.Count > 0)
            {
                tempRepeater.DataSource = cat.Categories;
                tempRepeater.DataBind();
            }
            else
            {
                tempRepeater.Visible = false;
            }

        }
    }
    protected void RepeaterCommand(Object source, RepeaterCommandEventArgs e)
    {
        if (e.CommandName == "SelectButton")
        {
            ImageButton ImageB = (ImageButton)e.CommandSource;
            string CatName = ((Literal)e.Item.FindControl("CategoryLiteral")).Text;
            // In edit mode CustomAttributes must hold at least six IDs, in order: the ID literal,
            // the name box, a dropdown, the parent-name box, the parent-ID box and a language
            // dropdown.
            if (SelectEditCategory)
            {
                string[] Atts = this.ViewState["CustomAttributes"].ToString().Split(';');
                Literal Id = (Literal)this.Parent.FindControl(Atts[0]);
                TextBox Ca = (TextBox)this.Parent.FindControl(Atts[1]);
                DropDownList Pc = (DropDownList)this.Parent.FindControl(Atts[2]);
                TextBox Pt = (TextBox)this.Parent.FindControl(Atts[3]);
                TextBox Ptid = (TextBox)this.Parent.FindControl(Atts[4]);
                DropDownList olist = (DropDownList)this.Parent.FindControl(Atts[5]);

                Category cat = new Category();
                cat.ID = Convert.ToInt32(ImageB.CommandArgument);
                // Loads the clicked category in the language chosen in the sixth control, not in
                // LanguageID.
                cat.LanguageID = Convert.ToInt32(olist.SelectedValue);
                cat.Load();

                Ca.Text = cat.Name;
                Id.Text = cat.ID.ToString();
                // Top-level categories may have no parent, in which case the parent boxes keep
                // their old text.
                if (cat.ParentCategory != null)
                {
                    Pt.Text = cat.ParentCategory.Name;
                    Ptid.Text = cat.ParentCategory.ID.ToString();
                }
            }
            else
            {
                // Otherwise three IDs are expected: the name box, the ID box, and a container that
                // is hidden once a category is picked.
                string[] Atts = this.ViewState["CustomAttributes"].ToString().Split(';');
                TextBox c = (TextBox)this.Parent.FindControl(Atts[0]);
                TextBox cid = (TextBox)this.Parent.FindControl(Atts[1]);

                c.Text = CatName;
                cid.Text = ImageB.CommandArgument;

                HtmlGenericControl modal = (HtmlGenericControl)this.Parent.FindControl(Atts[2]);
                modal.Visible = false;

                c.DataBind();
            }
        }
    }


    /// <summary>
    /// Runs when the attached repeater starts binding, and rebuilds the hidden field from the
    /// product's saved categories, overwriting any value that was posted back.
    /// </summary>
    protected void CategoryRepeater_DataBinding(object sender, EventArgs e)
    {
        string _selcats = sep[0].ToString();


        // Skips the work once the product is cached, so nested or repeated bindings do not reload
        // it.
        if (p == null)
        {
            if (ProductID > -1)
            {
                p = new Product();
                p.ID = ProductID;
                p.LanguageID = LanguageID;
                p.Load();
                for (int i = 0; i < p.Categories.Count; i++)
                {
                    _selcats += p.Categories[i].ID + sep[0].ToString();
                }
                SelectedValues.Value = _selcats;
            }
        }
    }

    /// <summary>
    /// The single delimiter '?'; it wraps every ID in the hidden field so that Contains checks
    /// match whole IDs only.
    /// </summary>
    char[] sep = { '?' };
}
