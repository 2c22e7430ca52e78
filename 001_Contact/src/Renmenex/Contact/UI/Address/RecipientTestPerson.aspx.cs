/*
 * Hosts a test-persons user control on a page that has no logic of its own. All behaviour comes
 * from the control and the markup.
 */
using System;
using System.Web.UI;
using System.Web.UI.HtmlControls;

namespace Renmenex.Contact.UI.Address
{
    public class RecipientTestPerson : Page {
        protected HtmlHead Head1;
        protected HtmlForm FormCategories;
        protected Renmenex.Contact.UI.Address.controls.testpersonen Testpersonen1;

        protected void Page_Load(object sender, EventArgs e)
        {

        }

        override protected void OnInit(EventArgs e)
        {
            // The designer-generated initialisation runs before the base OnInit.
            InitializeComponent();
            base.OnInit(e);
        }

        private void InitializeComponent()
        {
        }
    }
}
