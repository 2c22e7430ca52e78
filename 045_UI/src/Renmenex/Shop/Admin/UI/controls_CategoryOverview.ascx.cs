/*
 * Renders the category tree with a repeater, starting from the children of category 0 in
 * LanguageID or, when that is -1, in the UI language. Chosen category IDs are kept in the hidden
 * SelectedValues field as a '?'-delimited string such as "?3?17?". SelectedCatIDs splits this
 * string, and item binding checks each ID against it. Flags stored in ViewState choose the mode.
 * AddCatToProduct and EnableSearch show checkboxes that call SetCategory, while
 * SelectParentCategory and SelectEditCategory show a select button whose command writes into the
 * parent control's fields listed in CustomAttributes. The host sets the mode properties, then
 * calls InitCategoryList.
 */
namespace Renmenex.Shop.Admin.UI
{
    using System;
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using System.Web.UI.HtmlControls;

    using Renmenex.ContentUpdate;
    using Renmenex.ContentUpdate.Templates;
    using Renmenex.Labelling;
    using Renmenex.Shop;
    using Product = Renmenex.Shop.Product;


    public partial class controls_CategoryOverview : System.Web.UI.UserControl
    {
        /// <summary>
        /// Built in Page_Load from the UI language.
        /// </summary>
        protected Labelling CULabelling;
        /// <summary>
        /// Holds the UI language ID as a string, or "0" when Identity.UILanguageId throws. It is
        /// the tree's language when LanguageID is unset.
        /// </summary>
        protected string MaskLanguage;

        private bool mEnableSearch;
        private bool mSelectParentCategory;
        private bool mSelectEditCategory;
        private bool mAddCatToProduct;
        /// <summary>
        /// Product cached by CategoryRepeater_DataBinding. The null check means it is loaded at
        /// most once per instance, however often that handler runs.
        /// </summary>
        private Product p;

        private string[] mCustomAttributes;

        /// <summary>
        /// The single delimiter used in SelectedValues and in the contains checks.
        /// </summary>
        private char[] sep = new char[] {'?'};

        /// <summary>
        /// Returns -1 until set, and -1 means there is no product, so no categories are
        /// pre-selected.
        /// </summary>
        public int ProductID
        {
            get 
            {
                if (ViewState["ProductID"] != null)
                {
                    return (int)ViewState["ProductID"];
                }
                else
                {
                    return -1;
                }
            }
            set
            {
                ViewState.Add("ProductID", value);
            }

        }

        /// <summary>
        /// Returns -1 until set. InitCategoryList then uses MaskLanguage instead.
        /// </summary>
        public int LanguageID
        {
            get 
            {
                if (ViewState["LanguageID"] != null)
                {
                    return (int)ViewState["LanguageID"];
                }
                else
                {
                    return -1;
                }
            }
            set
            {
                ViewState.Add("LanguageID", value);
            }

        }

        public string[] SelectedCatIDs
        {
            get
            {

                // Outer '?' characters are trimmed before splitting, so "?3?17?" gives ["3","17"]
                // and "?" or "" gives an empty array.
                if (SelectedValues.Value.Trim(sep).Length > 0)
                {
    
                    return SelectedValues.Value.Trim(sep).Split(sep);
                }
                else
                {
                    return new string[0];
                }
            }
            set
            {
                // Whatever value is assigned, the setter only clears the selection.
                SelectedValues.Value = "";
            }
        }

        /// <summary>
        /// The getter reads the field, not ViewState, so it is true only in the request that set
        /// it.
        /// </summary>
        public bool EnableSearch
        {
            get
            {
                return mEnableSearch;
            }
            set
            {
                ViewState.Add("EnableSearch", value);
                mEnableSearch = value;
            }
        }

        /// <summary>
        /// Write-only. RepeaterCommand splits it on ';' and looks up each ID in Parent by position.
        /// </summary>
        public string CustomAttributes
        {
            set
            {
                ViewState.Add("CustomAttributes", value);
            }
        }

        public bool AddCatToProduct
        {
            get
            {
                return mAddCatToProduct;
            }
            set
            {
                ViewState.Add("AddCatToProduct", value);
                mAddCatToProduct = value;
            }
        }

        /// <summary>
        /// Read from ViewState, so the mode survives postbacks once the host sets it.
        /// </summary>
        public bool SelectParentCategory
        {
            get
            {
                if (ViewState["SelectParentCategory"] != null)
                {
                    return Convert.ToBoolean(ViewState["SelectParentCategory"]);
                }
                else
                {
                    return false;
                }
            }
            set
            {
                ViewState.Add("SelectParentCategory", value);
                mSelectParentCategory = value;
            }
        }

        public bool SelectEditCategory
        {
            get
            {
                if (ViewState["SelectEditCategory"] != null)
                {
                    return Convert.ToBoolean(ViewState["SelectEditCategory"]);
                }
                else
                {
                    return false;
                }
            }
            set
            {
                ViewState.Add("SelectEditCategory", value);
                mSelectEditCategory = true;
            }
        }


        protected void Page_Load(object sender, EventArgs e)
        {
            MaskLanguage = "0";
            try
            {
                MaskLanguage = Identity.UILanguageId.ToString();
            }
            catch
            {
            }

            CULabelling = new Labelling(Convert.ToInt32(MaskLanguage));

            // Writes the client ID of SelectedValues into the rendered markup.
            ScriptLiteral.Text = SelectedValues.ClientID;
        }

        /// <summary>
        /// For a product, SelectedValues is rebuilt from its categories (IDs 3 and 17 give
        /// "?3?17?"). A product without categories leaves the field as it was. The tree then binds
        /// the children of category 0.
        /// </summary>
        public void InitCategoryList()
        {

            Category CatList;
            if (ProductID > -1)
            {
                Product CatProduct = new Product();
                CatProduct.ID = ProductID;
                CatProduct.Load();
                string[] tmpCats = new string[CatProduct.Categories.Count];
                if (CatProduct.Categories.Count > 0)
                {
                    SelectedValues.Value = "?";
                    for (int i = 0; i < CatProduct.Categories.Count; i++)
                    {
                        SelectedValues.Value += CatProduct.Categories[i].ID.ToString() +  "?";
                    }
                }
            }

            CatList = new Category();
            CatList.ID = 0;
            if (LanguageID > -1)
            {
                CatList.LanguageID = LanguageID;
            }
            else
            {
                CatList.LanguageID = Convert.ToInt32(MaskLanguage);
            }
            CatR.DataSource = CatList.Categories;
            CatR.DataBind();
        }

        protected void CategoryRepeater_ItemDataBound(Object sender,
            RepeaterItemEventArgs e)
        {
            // *** FILTERS EVENT TO GET ONLY LIST ITEMS AND ALTERNATING LIST ITEMS
            if (e.Item.ItemType == ListItemType.AlternatingItem || e.Item.ItemType == ListItemType.Item)
            {
                // Each item carries its own nested CatR, name literal, checkbox and select button,
                // which are found by ID inside the item.
                Literal CategNameLiteral = (Literal)e.Item.FindControl("CategoryLiteral");
                Repeater NewRepeater = (Repeater)e.Item.FindControl("CatR");
                CheckBox SelectBox = (CheckBox)e.Item.FindControl("SelBox");
                ImageButton SelectButton = (ImageButton)e.Item.FindControl("SelBut");
                Category CategList = (Category) (e.Item.DataItem);
                SelectButton.CommandArgument = CategList.ID.ToString();
                CategNameLiteral.Text = CategList.Name;

                if (AddCatToProduct)
                {
                    // Wrapping the ID in delimiters on both sides stops ID 3 from matching "?13?".
                    if (SelectedValues.Value.Contains(sep[0].ToString() + CategList.ID + sep[0].ToString()))
                    {
                        SelectBox.Checked = true;
                    }
                }
                else
                {
                    SelectBox.Visible = false;
                    SelectButton.Visible = false;
                }

                // These blocks run in order and override one another. Search or add mode shows the
                // checkbox and hides the button, then a select mode shows the button again.
                if (mEnableSearch || AddCatToProduct)
                {
                    SelectBox.InputAttributes.Add("onclick", "SetCategory('" + CategList.ID + "')");
                    SelectBox.Visible = true;
                    SelectButton.Visible = false;
                    SelectBox.Checked = SelectedValues.Value.Contains("?" + CategList.ID.ToString() + "?");
                }

                if (SelectParentCategory || SelectEditCategory)
                {
                    SelectButton.Visible = true;
                }

                // Children are bound into the item's own repeater, and an item without children
                // hides that repeater.
                if(CategList.Categories.Count > 0)
                {
                    NewRepeater.DataSource = CategList.Categories;
                    NewRepeater.DataBind();
                }
                else
                {
                    NewRepeater.Visible = false;
                }
            }
        }

        /// <summary>
        /// In edit mode seven parent field IDs are expected in a fixed order. In parent-pick mode
        /// three are expected: parent name box, parent ID box and popup.
        /// </summary>
        protected void RepeaterCommand (Object source, RepeaterCommandEventArgs e)
        {
            if (e.CommandName == "SelectButton")
            {
                ImageButton categorySelected = (ImageButton)e.CommandSource;
                string categoryName = ((Literal)e.Item.FindControl("CategoryLiteral")).Text;
                TextBox catID = (TextBox)e.Item.FindControl("CatID");
                if (SelectEditCategory)
                {
                    String[] attributes = ViewState["CustomAttributes"].ToString().Split(';');
                    Literal catNr = (Literal)this.Parent.FindControl(attributes[0]);
                    TextBox catName = (TextBox)this.Parent.FindControl(attributes[1]);
                    DropDownList catStatus = (DropDownList)this.Parent.FindControl(attributes[2]);
                    TextBox parentCatName = (TextBox)this.Parent.FindControl(attributes[3]);
                    TextBox parentCateID = (TextBox)this.Parent.FindControl(attributes[4]);
                    DropDownList dropDownListLanguage = (DropDownList)this.Parent.FindControl(attributes[5]);
                    TextBox textBoxCatText = (TextBox)this.Parent.FindControl(attributes[6]);
                    
                    Category getCat = new Category();
                    getCat.ID = Convert.ToInt32(categorySelected.CommandArgument);
                    // The language comes from the host's language drop-down, so the form shows the
                    // category in the language currently chosen there.
                    getCat.LanguageID = Convert.ToInt32(dropDownListLanguage.SelectedValue);
                    getCat.Load();
                    catName.Text = getCat.Name;
                    textBoxCatText.Text = getCat.Text;
                    catNr.Text = getCat.ID.ToString();

                    // Parent fields are written only when a parent exists, so a category without
                    // one keeps whatever the fields held before.
                    if (getCat.ParentCategory != null)
                    {
                        parentCatName.Text = getCat.ParentCategory.Name;
                        parentCateID.Text = getCat.ParentCategory.ID.ToString();
                    }
                }
                else
                {
                    String[] attributes = ViewState["CustomAttributes"].ToString().Split(';');
                    TextBox parentCatName = (TextBox)this.Parent.FindControl(attributes[0]);
                    TextBox parentCateID = (TextBox)this.Parent.FindControl(attributes[1]);
                    parentCatName.Text = categoryName;
                    parentCateID.Text = categorySelected.CommandArgument;
                    HtmlGenericControl popUpDiv = (HtmlGenericControl)this.Parent.FindControl(attributes[2]);
                    popUpDiv.Visible = false;
                    // Raises the text box's DataBinding event; controls_CategoriesAdmin handles it
                    // to show its drop-downs again.
                    parentCatName.DataBind();
                }
            }
        }

        /// <summary>
        /// Builds the selection from the product loaded in LanguageID. Categories 5 and 9 give
        /// "?5?9?", and a product without categories gives "?".
        /// </summary>
        protected void CategoryRepeater_DataBinding(object sender, EventArgs e)
        {
            string catsString = sep[0].ToString();
            if( p == null && ProductID > -1)
            {
                p = new Product();
                p.ID = ProductID;
                p.LanguageID = LanguageID;
                p.Load();
                for (int ci = 0; ci < p.Categories.Count; ci++)
                {
                    catsString += p.Categories[ci].ID + sep[0].ToString();
                }
                SelectedValues.Value = catsString;
            }
        }

    }
}
