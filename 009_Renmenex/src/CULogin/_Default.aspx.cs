/*
 * Page code-behind whose load handler does nothing.
 */
using System;

namespace CULogin
{
    public class _Default : System.Web.UI.Page
    {
        protected void Page_Load(object sender, EventArgs e)
        {
            
        }
    }
}
