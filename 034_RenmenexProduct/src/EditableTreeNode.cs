/*
 * Tree node that wraps its rendered text in a div with class 'editable'. The div ends with a
 * right-floated link whose click calls the client-side raiseSelectEvent function.
 */
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Security.Permissions;
using System.Web;
using System.ComponentModel;


namespace Renmenex.Product
{
    public class EditableTreeNode : TreeNode
    {
       
        private string _editLabel = "edit";

        [Category("Appearance"), DefaultValue("")]
        public string EditLabel
        {
            get { return _editLabel; }
            set { _editLabel = value; }
        }

        protected override void RenderPreText(HtmlTextWriter writer)
        {
            writer.Write("<div class='editable'>");
            base.RenderPreText(writer);
        }

        protected override void RenderPostText(HtmlTextWriter writer)
        {
            // The link text is EditLabel, which is 'edit' unless set. The div opened in
            // RenderPreText is closed here, after the link and before the base post-text output.
            string script = "<a class='action' style='float: right;' href='#' onclick='raiseSelectEvent(this)'>" + _editLabel + "</a>";
           
                
            writer.Write( script+ "</div>");
            base.RenderPostText(writer);
        }
    }

}
