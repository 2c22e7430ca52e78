/*
 * Lets an admin attach the product named by prod_id to a product pool, create, edit, search or
 * delete pools, and list and reorder the pool's products. The product ID and current pool ID sit
 * in the hidden fields ProdIDTextBox and PoolIDTextBox. PoolNrTextLabel holds the pool open in the
 * create/edit popup, and an empty string means none. Changes to the pool assignment go through
 * AddPoolToProduct, which writes the product's PoolNr, saves it and rebinds ProductsGrid. Three
 * popups (create/edit, search, delete confirmation) open and close by toggling visibility.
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
    using Renmenex.Labelling;
    using Renmenex.Shop;
    using Product = Renmenex.Shop.Product;

    public partial class controls_ProductPoolAdmin : System.Web.UI.UserControl
    {
        private Labelling mCULabelling;

        /// <summary>
        /// Every caption and grid header is read from this on the first load, so the host must
        /// assign it before Page_Load.
        /// </summary>
        public Labelling CULabelling
        {
            get
            {
                return mCULabelling;
            }
            set
            {
                mCULabelling = value;
            }
        }

        protected void Page_Load(object sender, EventArgs e)
        {
            if (!IsPostBack)
            {
                Labelling();
                // The product is loaded only on the first request; later requests rely on the
                // hidden fields it fills here.
                if (Request.QueryString["prod_id"] != "")
                {
                    Product p = new Product();
                    p.ID = Convert.ToInt32(Request.QueryString["prod_id"]);
                    p.Load();
                    ProdIDTextBox.Value = p.ID.ToString();
                    ArtNrTextLabel.InnerText = p.Nr;
                    ProductTextLabel.InnerText = p.Description1;
                    // With no pool, the products grid is hidden; otherwise PoolNr becomes the
                    // current pool ID and that pool's products are listed.
                    if (p.Pool != null)
                    {
                        PoolIDTextBox.Value = p.PoolNr.ToString();
                        PoolTextBox.Text = p.Pool.Description;
                        InitProductsGrid();
                    }
                    else
                    {
                        ProductsGridDiv.Visible = false;
                    }
                }
            }
        }

        private void Labelling()
        {
            ArtNrLabel.InnerText = CULabelling.getString("ArtNrLabel");
            ProductLabel.InnerText = CULabelling.getString("ProductLabel");
            HeaderPart.InnerText = CULabelling.getString("ProductInfoLabel");

            PoolLabel.Text = CULabelling.getString("PoolLabel");
            
            // Grid headers are set by column index, so the first two ProductsGrid columns must
            // stay article number and product.
            ProductsGrid.Columns[0].HeaderText = CULabelling.getString("ArtNrLabel");
            ProductsGrid.Columns[1].HeaderText = CULabelling.getString("ProductLabel");

            PoolGrid.Columns[0].HeaderText = CULabelling.getString("PoolLabel");

            NewPoolButton.Text = CULabelling.getString("NewPoolButton");
            RemoveButton.Text = CULabelling.getString("RemoveButton");
            AddButton.Text = CULabelling.getString("AddButton");

            PoolNrLabel.InnerText = CULabelling.getString("PoolNrLabel");
            CreateDescriptionLabel.Text = CULabelling.getString("CaptionLabel");

            SavePoolButton.Text = CULabelling.getString("SaveButton");
            CancelPoolButton.Text = CULabelling.getString("CancelButton");
            DeletePoolButton.Text = CULabelling.getString("DeleteButton");

            SearchDialogButton.Text = CULabelling.getString("SearchButton");
            CancelSearchButton.Text = CULabelling.getString("CancelButton");
            DescriptionSearchLabel.Text = CULabelling.getString("CaptionLabel");
            DeleteOKButton.Text = CULabelling.getString("OKButton");
            DeleteCancelButton.Text = CULabelling.getString("CancelButton");
            DeleteMessage.Text = CULabelling.getString("DeleteQuestionMessage");
            DeleteLiteral.Text = CULabelling.getString("DeleteLabel");
            SearchTitleLiteral.Text = CULabelling.getString("SearchPoolLabel");
            CreatePoolTitleLiteral.Text = CULabelling.getString("CreateMutatePoolLabel");


        }

        /// <summary>
        /// An empty pool ID hides the grid. The ID data key lets rows be identified by product ID.
        /// </summary>
        private void InitProductsGrid()
        {
            if (PoolIDTextBox.Value != "")
            {
                ProductPool pool = new ProductPool();
                pool.ID = Convert.ToInt32(PoolIDTextBox.Value);
                ProductsGrid.DataSource = pool.Products;
                ProductsGrid.DataKeyNames = new string[] { "ID" };
                ProductsGrid.DataBind();
                ProductsGridDiv.Visible = true;
            }
            else
            {
                ProductsGridDiv.Visible = false;
            }
        }

        protected void ClosePopup_Click(object sender, ImageClickEventArgs e)
        {
            CreatePoolPopUp.Visible = false;
            SearchPoolPopUp.Visible = false;
        }

        /// <summary>
        /// An empty pool number in the popup creates a new pool. After Save, the pool's ID becomes
        /// the current pool and is attached to the product, and the popup fields are cleared for
        /// next time.
        /// </summary>
        protected void SavePoolButton_Click(object sender, EventArgs e)
        {
            ProductPool NewPool = new ProductPool();
            if (PoolNrTextLabel.InnerText != "")
            {
                NewPool.ID = Convert.ToInt32(PoolNrTextLabel.InnerText);
            }
            NewPool.Description = CreateDescriptionTextBox.Text;
            NewPool.Save();
            CreatePoolPopUp.Visible = false;
            PoolIDTextBox.Value = NewPool.ID.ToString();
            PoolTextBox.Text = NewPool.Description;
            CreateDescriptionTextBox.Text = "";
            PoolNrTextLabel.InnerText = "";
            AddPoolToProduct();
        }

        protected void CancelPoolButton_Click(object sender, EventArgs e)
        {
            CreatePoolPopUp.Visible = false;
        }

        protected void DeletePoolButton_Click(object sender, EventArgs e)
        {
            DeletePopUp.Visible = true;
        }

        /// <summary>
        /// With no current pool, the popup opens blank, so saving it creates a new pool.
        /// </summary>
        protected void EditPoolButton_Click(object sender, ImageClickEventArgs e)
        {
            if (PoolIDTextBox.Value != "")
            {
                ProductPool showPool = new ProductPool();
                showPool.ID = Convert.ToInt32(PoolIDTextBox.Value);
                showPool.Load();
                CreateDescriptionTextBox.Text = showPool.Description;
                PoolNrTextLabel.InnerText = showPool.ID.ToString();
            }
            CreatePoolPopUp.Visible = true;
        }

        protected void NewPoolButton_Click(object sender, EventArgs e)
        {
            CreatePoolPopUp.Visible = true;
        }

        /// <summary>
        /// Clearing the pool ID makes AddPoolToProduct write PoolNr 0, which detaches the product
        /// from any pool.
        /// </summary>
        protected void RemoveButton_Click(object sender, EventArgs e)
        {
            PoolIDTextBox.Value = "";
            PoolTextBox.Text = "";
            AddPoolToProduct();
        }

        /// <summary>
        /// Earlier results and search text are cleared before the search popup opens.
        /// </summary>
        protected void AddButton_Click(object sender, EventArgs e)
        {
            PoolGrid.DataSource = null;
            PoolGrid.DataBind();
            DescriptionSearchTextBox.Text = "";
            SearchPoolPopUp.Visible = true;
        }

        /// <summary>
        /// Description is set from the search box before Load, and the loaded collection is bound
        /// with ID as its key for PoolGrid_SelectedIndexChanged.
        /// </summary>
        protected void SearchDialogButton_Click(object sender, EventArgs e)
        {
            // searchproductpools
            ProductPools pool = new ProductPools();
            pool.Description = DescriptionSearchTextBox.Text;
            pool.Load();
            PoolGrid.DataSource = pool;
            PoolGrid.DataKeyNames = new string[] { "ID" };  
            PoolGrid.DataBind();
        }

        protected void CancelSearchButton_Click(object sender, EventArgs e)
        {
            SearchPoolPopUp.Visible = false;
        }

        protected void PoolGrid_SelectedIndexChanged(object sender, EventArgs e)
        {
            // SelectedValue is the ID key set by SearchDialogButton_Click.
            int poolId = Convert.ToInt32(PoolGrid.SelectedValue);
            ProductPool pool = new ProductPool();
            pool.ID = poolId;
            pool.Load();
            PoolIDTextBox.Value = pool.ID.ToString();
            PoolTextBox.Text = pool.Description;
            AddPoolToProduct();
            SearchPoolPopUp.Visible = false;
        }

        /// <summary>
        /// Reloads the product by its hidden ID before changing PoolNr, so the save keeps its other
        /// stored values. An empty pool ID is saved as 0.
        /// </summary>
        private void AddPoolToProduct()
        {
            Product p = new Product();
            p.ID = Convert.ToInt32(ProdIDTextBox.Value);
            p.Load();
            if(PoolIDTextBox.Value != "")
            {
                p.PoolNr = Convert.ToInt32(PoolIDTextBox.Value);
            }
            else
            {
                p.PoolNr = 0;
            }
            p.Save();
            InitProductsGrid();
        }

        protected void EditProductButton_Click(object sender, ImageClickEventArgs e)
        {
            ImageButton editButton = (ImageButton)sender;
            // Swaps only the prod_id value in the current URL. For example "...?prod_id=12" with
            // argument 40 becomes "...?prod_id=40".
            string prodUrl = Request.Url.AbsoluteUri.Replace("prod_id="+Request.QueryString["prod_id"], "prod_id="+editButton.CommandArgument);
            Response.Redirect(prodUrl);
        }

        /// <summary>
        /// Moves the row's product with DecreasePosition, saves it and rebinds the grid to show the
        /// new order.
        /// </summary>
        protected void UpProductButton_Click(object sender, ImageClickEventArgs e)
        {
            Product p = new Product();
            ImageButton pos = (ImageButton)sender;
            p.ID = Convert.ToInt32(pos.CommandArgument);
            p.Load();
            p.DecreasePosition();
            p.Save();
            InitProductsGrid();
        }

        /// <summary>
        /// Rows without ImageButton1, such as the header, are skipped. Data rows give both buttons
        /// their product ID as the command argument.
        /// </summary>
        protected void ProductsGrid_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            ImageButton editImageButton = (ImageButton)e.Row.FindControl("ImageButton1");
            ImageButton upImageButton = (ImageButton)e.Row.FindControl("ImageButton2");
            if (editImageButton != null)
            {
                Product p = (Product) e.Row.DataItem;
                editImageButton.CommandArgument = p.ID.ToString();
                upImageButton.CommandArgument = p.ID.ToString();
            }
        }

        /// <summary>
        /// A pool is deleted only when one is open in the edit popup. The current pool fields are
        /// then cleared, both popups close and the grid is hidden.
        /// </summary>
        protected void DeleteOKButton_Click(object sender, EventArgs e)
        {
            if (PoolNrTextLabel.InnerText != "")
            {
                ProductPool delPool = new ProductPool();
                delPool.ID = Convert.ToInt32(PoolNrTextLabel.InnerText);
                delPool.Delete();
            }
            CreateDescriptionTextBox.Text = "";
            PoolNrTextLabel.InnerText = "";
            PoolIDTextBox.Value = "";
            PoolTextBox.Text = "";
            DeletePopUp.Visible = false;
            CreatePoolPopUp.Visible = false;
            InitProductsGrid();
        }

        protected void DeleteCancelButton_Click(object sender, EventArgs e)
        {
            DeletePopUp.Visible = false;
        }

        protected void CloseDeletePopup_Click(object sender, ImageClickEventArgs e)
        {
            DeletePopUp.Visible = false;
        }
    }
}
