// Stand-in for the rich-text editor control Renmenex.MultiText.FreeTextBox (not served by any registry).
// Only the members the project calls. It renders a plain <textarea> holding the HTML text and reads the
// posted value back on postback; the editor's toolbar, support folder, CSS and language are kept as settings only.
using System.Collections.Specialized;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Renmenex.MultiText
{
    [ValidationProperty("Text")]
    public class FreeTextBox : WebControl, IPostBackDataHandler
    {
        public FreeTextBox() : base(HtmlTextWriterTag.Textarea) { }

        public string Text
        {
            get { return (string)ViewState["Text"] ?? ""; }
            set { ViewState["Text"] = value; }
        }

        public bool EnableHtmlMode
        {
            get { return (bool)(ViewState["EnableHtmlMode"] ?? true); }
            set { ViewState["EnableHtmlMode"] = value; }
        }

        public bool ReadOnly
        {
            get { return (bool)(ViewState["ReadOnly"] ?? false); }
            set { ViewState["ReadOnly"] = value; }
        }

        public string SupportFolder
        {
            get { return (string)ViewState["SupportFolder"] ?? ""; }
            set { ViewState["SupportFolder"] = value; }
        }

        public string DesignModeCss
        {
            get { return (string)ViewState["DesignModeCss"] ?? ""; }
            set { ViewState["DesignModeCss"] = value; }
        }

        public string DesignModeBodyHeight
        {
            get { return (string)ViewState["DesignModeBodyHeight"] ?? ""; }
            set { ViewState["DesignModeBodyHeight"] = value; }
        }

        public string Language
        {
            get { return (string)ViewState["Language"] ?? "de-DE"; }
            set { ViewState["Language"] = value; }
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
            if (ReadOnly) writer.AddAttribute(HtmlTextWriterAttribute.ReadOnly, "readonly");
            base.AddAttributesToRender(writer);
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            writer.Write(HttpUtility.HtmlEncode(Text));
        }

        public bool LoadPostData(string postDataKey, NameValueCollection postCollection)
        {
            string posted = postCollection[postDataKey];
            if (posted == null || ReadOnly || posted == Text) return false;
            Text = posted;
            return true;
        }

        public void RaisePostDataChangedEvent() { }
    }
}
