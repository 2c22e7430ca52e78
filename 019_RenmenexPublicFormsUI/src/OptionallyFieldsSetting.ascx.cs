/*
 * Builds the settings for an optional, collapsible group of form fields from a content container,
 * and renders the link that toggles the group. The constructor reads the title, text, initial
 * collapsed state and both toggle captions only when the activate field is "true". Otherwise the
 * texts are emptied, and Activate and Collapsed keep their false default. GetLink then puts the
 * captions and a checkbox id into a fixed anchor.
 */
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Renmenex.SessionState;
using Renmenex.ContentUpdate;

namespace Renmenex.PublicForms.UI
{
    public class OptionallyFieldsSetting
    {
        public OptionallyFieldsSetting(Container ctn)
        {
            if(ctn.Fields["optionally-fields-activate"].Properties["Value"].Value == "true")
            {
				Activate = true;
				Title = ctn.Fields["optionally-fields-title"].Properties["Value"].Value;
                Text = ctn.Fields["optionally-fields-text"].Properties["Value"].Value;
                if (ctn.Fields["optionally-fields-collapsed"].Properties["Value"].Value == "true")
                {
                    Collapsed = true;
                }
                 TextWhenExpanded= ctn.Fields["text-expanded"].Properties["Value"].Value;
                 TextWhenCollapsed = ctn.Fields["text-collapsed"].Properties["Value"].Value;
            }
            else
            {
                Text = "";
                TextWhenExpanded = "";
                TextWhenCollapsed = "";
            }
        }

       public bool Activate { get; set; }
	   public string Title { get; set; }
       public string Text { get; set; }
       public bool Collapsed { get; set; }
       public string TextWhenExpanded { get; set; }
       public string TextWhenCollapsed { get; set; }
       public string GetLink(string checkboxId="")
       {
        
            string sformat = "<a class='btn-toggle-optional' href='javascript:void(0)' data-checkbox='{2}' data-reveal-target='revealOnChecked' data-show='false' data-msg-expanded='{1}' data-msg-collapsed='{0}'>{0}</a>";

            // {0} fills both data-msg-collapsed and the visible link text. For example, "Show",
            // "Hide" and "cb1" give a link that shows "Show", with data-msg-expanded='Hide' and
            // data-checkbox='cb1'.
            return string.Format(sformat, TextWhenCollapsed, TextWhenExpanded, checkboxId);
       }
    }
}
