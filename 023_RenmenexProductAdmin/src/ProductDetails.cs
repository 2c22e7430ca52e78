/*
 * Hosts an admin page for one product. On each load it sets the UI language from the query string,
 * reads the product record for the id held in view state or passed as prodid, builds a one-entry
 * main tab bar and an eight-entry sub-tab bar, and loads into a placeholder the user control
 * chosen by the subtab query value. The public Save, Delete, Clear and ReloadProduct methods act
 * on that product. Save runs the basic-data control first and then the loaded sub-control through
 * ICooperate. Product id and detail id persist in view state, and the language id in session.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Renmenex.ProductAdmin
{
    public class ProductDetails : System.Web.UI.Page
    {
        protected System.Web.UI.HtmlControls.HtmlHead Head1;
        protected System.Web.UI.HtmlControls.HtmlForm form1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl TitleLabel;
        protected Renmenex.ProductAdmin.UI.TabBar tabBar;
        protected pd_BasicTechData ctrlBasic;
        protected Renmenex.ProductAdmin.UI.TabBar subTabBar;
        protected System.Web.UI.WebControls.PlaceHolder phSubFunction;
        protected Labelling.Labelling CULabelling;
        /// <summary>
        /// Filled by loadProduct only when a non-zero product id is found; otherwise it stays null,
        /// which Delete handles by reading the record itself.
        /// </summary>
        protected Product.Model_PROD_base_Product model;
        /// <summary>
        /// Set in Save from the model id after saving and used to build the redirect URL for a
        /// newly created product.
        /// </summary>
        protected int productID;

        /// <summary>
        /// Fallback language id read from settings for each page instance; used when the session
        /// holds no language.
        /// </summary>
        protected int defaultLang = ContentUpdate.UtilCommon.GetSettingDefaultLanguage();

        public Product.Model_PROD_base_Product _Product
        {
            get { return model; }
            set { model = value; }
        }

        /// <summary>
        /// Kept as a string in view state so it survives postbacks; a missing or unparsable value
        /// reads as 0, which the rest of the page treats as no product.
        /// </summary>
        public int _ProductId
        {
            get
            {
                int ret = 0;
                if (this.ViewState["productID"] != null)
                    int.TryParse(this.ViewState["productID"].ToString(), out ret);
                return ret;
            }
            set { 
                    this.ViewState["productID"] = value.ToString();
                }
        }

        /// <summary>
        /// Uses the same view-state scheme as _ProductId; loadProduct sets it on every request from
        /// the detaid query value.
        /// </summary>
        public int _DetailID
        {
            get
            {
                int ret = 0;
                if (this.ViewState["DetailID"] != null)
                    int.TryParse(this.ViewState["DetailID"].ToString(), out ret);
                return ret;
            }
            set { this.ViewState["DetailID"] = value.ToString(); }
        }

        /// <summary>
        /// Held in session rather than view state, so a language chosen here carries over to later
        /// requests in the same session. An unset value yields defaultLang, but an unparsable one
        /// yields 0, because TryParse overwrites ret on failure.
        /// </summary>
        public int _LanguageID
        {
            get
            {
                int ret = defaultLang;
                if (Session["PROD_LanguageID"] != null)
                    int.TryParse(Session["PROD_LanguageID"].ToString(), out ret);
                return ret;
            }
            set { Session["PROD_LanguageID"] = value.ToString(); }
        }

        /// <summary>
        /// Must run after loadProduct, because every sub-tab link embeds the current _ProductId;
        /// product 42 gives ../ProductDetails.aspx?subtab=3&amp;prodid=42 for the fourth sub-tab.
        /// The order of captions and links matches the case numbers in loadSubFunction.
        /// </summary>
        private void initTabBar()
        {
            int TabCount = 1;
            string[] TabCaption = new string[TabCount];
            string[] TabLinks = new string[TabCount];
            TabCaption[0] = CULabelling.getString("PROD_Product");
            TabLinks[0] = "../ProductDetails.aspx";
            tabBar.TabCaption = TabCaption;
            tabBar.TabLinks = TabLinks;
            tabBar.Visible = true;

            string[] subTabCaption = new string[]{
				CULabelling.getString("PROD_ProductDetails"), 
				CULabelling.getString("PROD_Specifications"),
				CULabelling.getString("PROD_Accessories"), 
				CULabelling.getString("PROD_Articles"),
				CULabelling.getString("PROD_Images"),
				CULabelling.getString("PROD_Download"),
				CULabelling.getString("PROD_Certificates"),
				CULabelling.getString("PROD_Categories"),
			};
            string[] subTabLinks = new string[]{
				 "../ProductDetails.aspx?subtab=0&prodid=" + this._ProductId.ToString(), 
				 "../ProductDetails.aspx?subtab=1&prodid=" + this._ProductId.ToString(), 
				 "../ProductDetails.aspx?subtab=2&prodid=" + this._ProductId.ToString(), 
				 "../ProductDetails.aspx?subtab=3&prodid=" + this._ProductId.ToString(), 
				 "../ProductDetails.aspx?subtab=4&prodid=" + this._ProductId.ToString(), 
				 "../ProductDetails.aspx?subtab=5&prodid=" + this._ProductId.ToString(), 
				 "../ProductDetails.aspx?subtab=6&prodid=" + this._ProductId.ToString(), 
				 "../ProductDetails.aspx?subtab=7&prodid=" + this._ProductId.ToString(), 
			};
            subTabBar.TabCaption = subTabCaption;
            subTabBar.TabLinks = subTabLinks;
            subTabBar.Visible = true;
            // Makes TabBar hide sub-tabs according to the PROD_Enable_* settings.
            subTabBar.isCustomizedForProductManagement = true;
        }

        /// <summary>
        /// A non-empty lang query value that differs from the session language replaces it and
        /// drops the cached labels in session. A lang value that does not parse sets the language
        /// to 0, since TryParse overwrites the default. The labelling object itself is built from
        /// ContentUpdate.Identity.UILanguageId, not from _LanguageID.
        /// </summary>
        private void initLabelling()
        {
            if (Request.QueryString["lang"] != null && Request.QueryString["lang"] != "")
            {
                int lang = defaultLang;
                int.TryParse(Request.QueryString["lang"], out lang);
                if (this._LanguageID != lang)
                {
                    this._LanguageID = lang;
                    if (System.Web.HttpContext.Current.Session["labels"] != null)
                    {
                        System.Web.HttpContext.Current.Session["labels"] = null;
                    }
                }
            }
            CULabelling = new Labelling.Labelling(ContentUpdate.Identity.UILanguageId);
            TitleLabel.InnerText = CULabelling.getString("PROD_ProductManagement");
        }

        /// <summary>
        /// Order matters: labels are needed for tab captions, and the product id is needed for tab
        /// links. The sub-control is added on every request, postbacks included, as dynamically
        /// loaded controls must be.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            initLabelling();
            loadProduct();
            initTabBar();
            loadSubFunction();

            // The message appears only on a first request whose msg value is exactly searchempty.
            if (!this.IsPostBack && !string.IsNullOrEmpty(Request.QueryString["msg"]) && Request.QueryString["msg"] == "searchempty")
                ctrlBasic.ShowMessage(Request.QueryString["msg"]);
        }


        /// <summary>
        /// A missing or non-numeric subtab leaves subtab at 0, so the details control loads and
        /// SelectedTab keeps its default. A number outside 0 to 7 matches no case, so the
        /// placeholder ends up empty.
        /// </summary>
        private void loadSubFunction()
        {
            Control subFunction = null;
            //subtab begine with 0
            int subtab = 0;
            if ((Request.QueryString["subtab"] != null) && (int.TryParse(Request.QueryString["subtab"], out subtab)))
            {
                subTabBar.SelectedTab = subtab;
            }
            switch (subtab)
            {
                case 0:
                    subFunction = this.LoadControl("controls/pd_ProductDetails.ascx");
                    break;
                case 1:
                    subFunction = this.LoadControl("controls/pd_Specifications.ascx");
                    break;
                case 2:
                    subFunction = this.LoadControl("controls/pd_Accessories.ascx");
                    break;
                case 3:
                    subFunction = this.LoadControl("controls/pd_Articles.ascx");
                    break;
                case 4:
                    subFunction = this.LoadControl("controls/pd_Images.ascx");
                    break;
                case 5:
                    subFunction = this.LoadControl("controls/pd_Download.ascx");
                    break;
                case 6:
                    subFunction = this.LoadControl("controls/pd_Certificates.ascx");
                    break;
                case 7:
                    subFunction = this.LoadControl("controls/pd_Categories.ascx");
                    break;
            }
            // Clearing first keeps the placeholder to at most one control, which Save, Delete and
            // ReloadProduct read at index 0.
            phSubFunction.Controls.Clear();
            if (subFunction != null)
            {
                phSubFunction.Controls.Add(subFunction);
            }
        }

        /// <summary>
        /// An id already in view state takes priority over the prodid query value, so postbacks
        /// keep working on the same product. The record is read in the current language. If the
        /// read fails or no id is found, _ProductId is reset to 0.
        /// </summary>
        private void loadProduct()
        {
            bool isClearFlag = false;

            int prodId = 0;
            if (this._ProductId != 0)
            {
                prodId = this._ProductId;
            }
            else if (Request.QueryString["prodid"] != null)
                int.TryParse(Request.QueryString["prodid"],out prodId );

            if (prodId != 0)
            {
                model = new Product.Model_PROD_base_Product();
                model.__fk_language_id = this._LanguageID;
                if (model._Read(prodId))
                {
                    _ProductId = prodId;
                }
                else
                {
                    isClearFlag = true;
                }
            }
            else
            {
                isClearFlag = true;
            }
            if (isClearFlag)
            {
                _ProductId = 0;
            }
            // Read on every request, postbacks included, so a request without detaid resets
            // _DetailID to 0.
            int detailId = 0;
            if (Request.QueryString["detaid"] != null)
                int.TryParse(Request.QueryString["detaid"], out detailId);

            _DetailID = detailId;
        }

        public void ReloadProduct()
        {
            initTabBar();

            ICooperate ctrl = phSubFunction.Controls[0] as ICooperate;
        }
        /// <summary>
        /// Redirects to the same path keeping only subtab, defaulting to 0. Because prodid is
        /// dropped and view state does not survive a redirect, the new request starts with no
        /// product.
        /// </summary>
        public void Clear()
        {
            string tabid = "0";
            if (Request.QueryString["subtab"] != null)
            {
                tabid = Request.QueryString["subtab"];
            }
            Response.Redirect(Request.Url.AbsolutePath + string.Format("?subtab={0}", tabid));
        }

        /// <summary>
        /// A product id of 0 or less marks the product as new. The basic-data control saves first,
        /// and its failure ends the call. Otherwise the sub-control, if it implements ICooperate,
        /// is validated, saved, reported by a save or error message, and reloaded either way. For a
        /// new product on any sub-tab after the first, the page redirects with the new id, e.g.
        /// ?prodid=15&amp;subtab=2.
        /// </summary>
        public bool Save()
        {
            bool ret = false;

            if (this._ProductId <= 0)
                isSaveNew = true;

            ret = ctrlBasic.Save();
            if (!ret)
                return ret;

            if (phSubFunction.Controls.Count > 0)
            {
                ICooperate ctrl = phSubFunction.Controls[0] as ICooperate;

                if (ctrl != null)
                {
                    ret = ctrl.IsValidate();
                    if (ret)
                        ret = ctrl.Save();

                    if (ret)
                        ctrlBasic.ShowMessage("save");
                    else
                    {
                        ctrlBasic.ShowMessage("error");
                    }
                }
                
                ICooperate ctrl1 = phSubFunction.Controls[0] as ICooperate;
                if (ctrl1 != null)
                    ctrl1.Reload();
            }
            productID = model.__PROD_base_Product_id;

            if (isSaveNew)
            {
                if (subTabBar.SelectedTab > 0)
                    Response.Redirect(Request.Url.AbsolutePath + string.Format("?prodid={0}&subtab={1}", productID, subTabBar.SelectedTab));
            }
            return ret;
        }

        /// <summary>
        /// If loadProduct created no model, the record is read here by _ProductId first. Creator
        /// and modifier ids are both set to the logged-in user before deletion. On success the
        /// basic control and sub-control are cleared and a delete message is shown.
        /// </summary>
        public bool Delete()
        {
            bool ret = false;
            if (model == null)
            {
                model = new Product.Model_PROD_base_Product();
                model.__fk_language_id = this._LanguageID;
                model._Read(_ProductId);
            }

            model.__fk_language_id = this._LanguageID;
            model.__fk_Contact_Id_Created = Product.Utility.GetLoginUserID(Request);
            model.__fk_Contact_Id_Modified = Product.Utility.GetLoginUserID(Request);

            ret = model._Delete();
            if (ret)
            {
                this.ctrlBasic.ClearProductInfo();
                ICooperate ctrl = phSubFunction.Controls[0] as ICooperate;
                if (ctrl != null)
                    ctrl.Clear();
                this.ctrlBasic.ShowMessage("delete");
            }
            return ret;
        }

        #region Web Form Designer generated code
        override protected void OnInit(EventArgs e)
        {
            //
            // CODEGEN: This call is required by the ASP.NET Web Form Designer.
            //
            InitializeComponent();
            base.OnInit(e);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
        }

        #endregion

        /// <summary>
        /// Set by Save and read later in the same call; once true, it stays true for the rest of
        /// the request.
        /// </summary>
        public bool isSaveNew = false;
    }
}
