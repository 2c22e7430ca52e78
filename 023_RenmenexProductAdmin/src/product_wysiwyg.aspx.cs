/*
 * Declares a page whose only server-side field is its head control; Page_Load is empty, so it runs
 * no code of its own.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

namespace Renmenex.ProductAdmin
{
    public class product_wysiwyg : System.Web.UI.Page
    {
        protected System.Web.UI.HtmlControls.HtmlHead Head1;
        
        protected void Page_Load(object sender, EventArgs e)
        {

        }
    }
}
