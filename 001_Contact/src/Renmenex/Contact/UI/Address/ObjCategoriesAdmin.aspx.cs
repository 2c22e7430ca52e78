/*
 * Shows one object's name, id and class icon, and puts its category list in admin mode for that
 * object. Page_Load takes the object id from the "Obj_id" query value and hands it to the
 * categories control. It then fetches the tab bar HTML over HTTP from a script in the same
 * application and keeps it in BarTabs. Finally it loads the object to fill the labels and the
 * image.
 */
using System;
using System.Net;
using System.IO;
using System.Text;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;


namespace Renmenex.Contact.UI.Address
{
    public class ObjCategoriesAdmin : System.Web.UI.Page
    {
        protected Obj NewsObj;
        protected string BarTabs;
        protected string ObjID;
        protected System.Web.UI.HtmlControls.HtmlHead Head1;
        protected System.Web.UI.HtmlControls.HtmlForm FormCategories;
        protected System.Web.UI.WebControls.Label TitleLabel;
        protected System.Web.UI.WebControls.Label lblMsgInfo;
        protected  Renmenex.Contact.UI.Address.controls.TabBar TabBar1;
        protected System.Web.UI.WebControls.ImageButton ClassBild;
        protected System.Web.UI.WebControls.Label lblID;
        protected System.Web.UI.WebControls.Label lblName;
        protected Renmenex.Contact.UI.Address.controls.ContactCategories Categories1;
        protected System.Web.UI.WebControls.Button Save;

        private void Page_Load(object sender, System.EventArgs e)
        {

        
            // Without an "Obj_id" query value the page uses the fixed id "11", so it always has an
            // object to show.
            if (Request.QueryString["Obj_id"] != null)
            {
                this.ObjID = Request.QueryString["Obj_id"];
            }
            else
            {
                this.ObjID = "11";
            }
            Categories1.Admin = true;
            Categories1.ObjID = this.ObjID;

            // The local server address, the application path and this request's query string are
            // combined, so PropertiesBar.asp gets the same parameters as this page.
            string Address_php = Request.ServerVariables["LOCAL_ADDR"] + Request.ApplicationPath + "/tool/PropertiesBar.asp" + Request.Url.Query;

            try
            {
                // This is a blocking HTTP round trip to the same server on every load, including
                // postbacks. The response body is decoded as ASCII.
                System.Net.WebRequest req = System.Net.WebRequest.Create("http://" + Address_php);
                using (System.Net.WebResponse resp = req.GetResponse())
                using (System.IO.StreamReader sr = new System.IO.StreamReader(resp.GetResponseStream(), System.Text.Encoding.ASCII))
                {
                    this.BarTabs = sr.ReadToEnd();
                }
            }
            catch (System.Net.WebException webEx)
            {
                // If the request fails, BarTabs holds the WebException status name (for example
                // "ConnectFailure") instead of the tab HTML.
                this.BarTabs = webEx.Status.ToString();
            }

            this.NewsObj = new Obj(this.ObjID);

            lblName.Text = NewsObj.Name;
            lblID.Text = NewsObj.ID.ToString();
            // The icon URL is built from the request host and the object's ClassID. A ClassID of
            // 4, for example, gives ".../contentupdate/tool/img/class4.gif".
            ClassBild.ImageUrl = "http://" + Request.Url.Host + "/contentupdate/tool/img/class" + NewsObj.ClassID + ".gif";

        }

        #region Vom Web Form Designer generierter Code
        override protected void OnInit(EventArgs e)
        {
            //
            // CODEGEN: Dieser Aufruf ist für den ASP.NET Web Form-Designer erforderlich.
            //
            InitializeComponent();
            // Runs InitializeComponent before base.OnInit so that Page_Load is attached to Load
            // before the page life cycle goes on.
            base.OnInit(e);
        }

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung. Der Inhalt der Methode darf
        /// nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.Load += new System.EventHandler(this.Page_Load);

        }
        #endregion



    }
}
