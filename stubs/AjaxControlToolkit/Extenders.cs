// Stand-in for the ASP.NET AJAX Control Toolkit (AjaxControlToolkit.dll, an old version that no registry serves
// under this API). Plain server controls with the members this project's code and markup use: the extenders
// keep their settings and render no client behaviour of their own (the watermark becomes the target box's
// HTML placeholder); ToolkitScriptManager is the framework's ScriptManager.
using System.Web.UI;
using System.Web.UI.WebControls;

namespace AjaxControlToolkit
{
    public class ToolkitScriptManager : ScriptManager
    {
    }

    public abstract class ExtenderControlBase : Control
    {
        public ExtenderControlBase() { Enabled = true; }

        public string TargetControlID
        {
            get { return (string)ViewState["TargetControlID"] ?? ""; }
            set { ViewState["TargetControlID"] = value; }
        }

        public string BehaviorID
        {
            get { return (string)ViewState["BehaviorID"] ?? ""; }
            set { ViewState["BehaviorID"] = value; }
        }

        public bool Enabled
        {
            get { return (bool)(ViewState["Enabled"] ?? true); }
            set { ViewState["Enabled"] = value; }
        }

        protected Control FindTarget()
        {
            if (string.IsNullOrEmpty(TargetControlID)) return null;
            for (Control c = NamingContainer; c != null; c = c.NamingContainer)
            {
                Control t = c.FindControl(TargetControlID);
                if (t != null) return t;
            }
            return null;
        }

        protected string Get(string key) { return (string)ViewState[key] ?? ""; }
        protected void Set(string key, string value) { ViewState[key] = value; }
    }

    public class CalendarExtender : ExtenderControlBase
    {
        public string OnClientDateSelectionChanged { get { return Get("OnClientDateSelectionChanged"); } set { Set("OnClientDateSelectionChanged", value); } }
        public string OnClientShown { get { return Get("OnClientShown"); } set { Set("OnClientShown", value); } }
        public string OnClientHidden { get { return Get("OnClientHidden"); } set { Set("OnClientHidden", value); } }
    }

    public class TextBoxWatermarkExtender : ExtenderControlBase
    {
        public string WatermarkText { get { return Get("WatermarkText"); } set { Set("WatermarkText", value); } }

        /// <summary>
        /// The toolkit's watermark is written into the box by client script and removed on focus.
        /// Here only the placeholder attribute is set, and only when the extender is enabled and
        /// has text.
        /// </summary>
        protected override void OnPreRender(System.EventArgs e)
        {
            base.OnPreRender(e);
            TextBox box = FindTarget() as TextBox;
            if (Enabled && box != null && !string.IsNullOrEmpty(WatermarkText))
                box.Attributes["placeholder"] = WatermarkText;
        }
    }

    public class PopupControlExtender : ExtenderControlBase
    {
        public string PopupControlID { get { return Get("PopupControlID"); } set { Set("PopupControlID", value); } }
    }

    /// <summary>
    /// ServicePath and ServiceMethod are stored but never called. In the toolkit, the browser calls
    /// that web method as the user types.
    /// </summary>
    public class AutoCompleteExtender : ExtenderControlBase
    {
        public string ServicePath { get { return Get("ServicePath"); } set { Set("ServicePath", value); } }
        public string ServiceMethod { get { return Get("ServiceMethod"); } set { Set("ServiceMethod", value); } }
        public string OnClientShown { get { return Get("OnClientShown"); } set { Set("OnClientShown", value); } }
        public string OnClientHidden { get { return Get("OnClientHidden"); } set { Set("OnClientHidden", value); } }
    }
}
