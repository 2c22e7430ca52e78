/*
 * Reads a content container's data-security settings for a form. Only the exact value "true" in
 * the activate field turns it on and copies the title, text and checkbox label. Any other value
 * leaves Activate false with empty title and text.
 */
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Renmenex.SessionState;
using Renmenex.ContentUpdate;

namespace Renmenex.PublicForms.UI
{
    public class DataSecurityProtection
    {
        public DataSecurityProtection(Container ctn)
        {
            if(ctn.Fields["data-security-protection-activate"].Properties["Value"].Value == "true")
            {
				Activate = true;
				Title = ctn.Fields["title"].Properties["Value"].Value;
                Text = ctn.Fields["text"].Properties["Value"].Value;
				CheckboxLabel = ctn.Fields["CheckboxLabel"].Properties["Value"].Value;
            }
            else
            {
                Title = "";
                Text = "";
            }
        }

       public bool Activate { get; set; }
	   public string Title { get; set; }
       public string CheckboxLabel { get; set; }
       public string Text { get; set; }
       public string GetText { get; set; }
    }
}
