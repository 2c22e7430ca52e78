/*
 * Runs the product settings admin screen. On each request it works out the content language, sets
 * the page title and a five-tab bar, and loads one of five settings user controls into a
 * placeholder, chosen by the tab query value. The language is kept in session under
 * PROD_LanguageID. The loaded controls read it back through _LanguageID by casting their Page to
 * this class, so initLabelling must run before loadSubFunction.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.Caching;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.Labelling;
using Renmenex.ProductAdmin.UI;

namespace Renmenex.ProductAdmin
{
    public partial class ProductSettings : System.Web.UI.Page
    {
        /// <summary>
        /// Fallback content language, used while the session holds no language value.
        /// </summary>
        protected int defaultLang = Renmenex.ContentUpdate.Identity.UILanguageId;
        protected Renmenex.Labelling.Labelling CULabelling;

        /// <summary>
        /// Content language kept across requests in session. The getter parses the stored string,
        /// and TryParse sets lang to 0 when that string isn't a number.
        /// </summary>
        public int _LanguageID
        {
            get
            {
                int lang = defaultLang;
                if (Session["PROD_LanguageID"] != null)
                {
                    int.TryParse(Session["PROD_LanguageID"].ToString(), out lang);
                }
                return lang;
            }
            set
            {
                Session["PROD_LanguageID"] = value.ToString();
            }
        }

        /// <summary>
        /// Captions, links and the cases in loadSubFunction line up by position: caption i links to
        /// tab=i, which loads control i.
        /// </summary>
        private void initTabBar()
        {
            string[] tabCaptions =
            {
                CULabelling.getString("PROD_DownloadTypes"),
                CULabelling.getString("PROD_Certificates"),
                CULabelling.getString("PROD_Categories"),
                CULabelling.getString("PROD_SpecificationTypes"),
                CULabelling.getString("PROD_Specifications")   
            };
            string[] tabLinks =
            {
                "../ProductSettings.aspx?tab=0",
                "../ProductSettings.aspx?tab=1",
                "../ProductSettings.aspx?tab=2",
                "../ProductSettings.aspx?tab=3",
                "../ProductSettings.aspx?tab=4"
            };
            tabBar.TabCaption = tabCaptions;
            tabBar.TabLinks = tabLinks;
            tabBar.Visible = true;
        }
        
        private void initLabelling()
        {
            // Example: lang=3 while the session holds 2 stores 3 and drops the session labels
            // entry. An empty or missing lang leaves the language as it is, and a non-numeric one
            // becomes 0.
            if (Request.QueryString["lang"] != null && Request.QueryString["lang"] != "")
            {
                int _newLang = 0;
                int.TryParse(Request.QueryString["lang"], out  _newLang);
                if (_LanguageID != _newLang)
                {
                    _LanguageID = _newLang;
                    if (HttpContext.Current.Session["labels"] != null) HttpContext.Current.Session["labels"] = null;
                }
            }
            // The title and tab captions use the UI language, not _LanguageID.
            CULabelling = new Renmenex.Labelling.Labelling(Renmenex.ContentUpdate.Identity.UILanguageId);
            TitleLabel.InnerText = CULabelling.getString("PROD_ProductManagement");
        }
        
        protected void Page_Load(object sender, EventArgs e)
        {
            // Order matters: initTabBar needs CULabelling, and the child control reads the
            // language stored here.
            initLabelling();
            initTabBar();
            loadSubFunction();
        }

        //載入次功能表
        private void loadSubFunction()
        {
            Control subFuncControl = null;
            int subFuncTabIndex = 0;
            // A missing or non-numeric tab leaves index 0, so the download types control is the
            // default. A number outside 0 to 4 selects that tab but loads nothing.
            if (Request.QueryString["tab"] != null && int.TryParse(Request.QueryString["tab"], out subFuncTabIndex))
            {
                tabBar.SelectedTab = subFuncTabIndex;
            }
            switch (subFuncTabIndex)
            {
                case 0:
                    subFuncControl = LoadControl("controls/ps_DownloadTypes.ascx");
                    break;
                case 1:
                    subFuncControl = LoadControl("controls/ps_Certificates.ascx");
                    break;
                case 2:
                    subFuncControl = LoadControl("controls/ps_Categories.ascx");
                    break;
                case 3:
                    subFuncControl = LoadControl("controls/ps_SpecificationTypes.ascx");
                    break;
                case 4:
                    subFuncControl = LoadControl("controls/ps_Specifications.ascx");
                    break;
            }

            // The chosen control is loaded again on every request, postbacks included, which
            // ASP.NET needs so that the control's button and grid events can fire.
            phSubFunction.Controls.Clear();
            if (subFuncControl != null)
            {
                phSubFunction.Controls.Add(subFuncControl);
            }
        }
    }
}
