// Stand-in for Microsoft's ReportViewer web control (Microsoft.Reporting.WebForms, with the
// Microsoft.ReportingServices namespace that pages import), which no registry serves and Mono lacks. The report
// server it shows (SQL Server Reporting Services) is a host that can't be had, so this plain control renders the
// report's name and a link to the report on the configured server through its URL access
// (<server>?<path>&rs:Command=Render&<parameter>=<value>...). Only the members this project calls.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Microsoft.Reporting.WebForms
{
    public class ReportParameter
    {
        public ReportParameter(string name, string value)
        {
            Name = name;
            Values = new List<string> { value };
        }

        public string Name { get; set; }
        public List<string> Values { get; private set; }
    }

    public class ServerReport
    {
        private readonly List<ReportParameter> parameters = new List<ReportParameter>();

        public string DisplayName { get; set; }
        public string ReportPath { get; set; }
        public Uri ReportServerUrl { get; set; }

        public void SetParameters(IEnumerable<ReportParameter> values)
        {
            foreach (ReportParameter p in values)
            {
                if (p == null) continue;
                parameters.RemoveAll(x => string.Equals(x.Name, p.Name, StringComparison.OrdinalIgnoreCase));
                parameters.Add(p);
            }
        }

        // The report's address on the report server (URL access).
        internal string RenderUrl()
        {
            if (ReportServerUrl == null || string.IsNullOrEmpty(ReportPath)) return null;
            string query = HttpUtility.UrlPathEncode(ReportPath) + "&rs:Command=Render" + string.Concat(parameters.SelectMany(
                p => p.Values.Select(v => "&" + HttpUtility.UrlEncode(p.Name) + "=" + HttpUtility.UrlEncode(v ?? ""))));
            return ReportServerUrl.AbsoluteUri + "?" + query;
        }
    }

    public class ReportViewer : WebControl
    {
        private readonly ServerReport serverReport = new ServerReport();

        public ReportViewer() : base(HtmlTextWriterTag.Div) { }

        public ServerReport ServerReport { get { return serverReport; } }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            string url = serverReport.RenderUrl();
            string name = string.IsNullOrEmpty(serverReport.DisplayName) ? serverReport.ReportPath : serverReport.DisplayName;
            if (url == null)
            {
                writer.WriteEncodedText(name ?? "");
                return;
            }
            writer.AddAttribute(HtmlTextWriterAttribute.Href, url);
            writer.AddAttribute(HtmlTextWriterAttribute.Target, "_blank");
            writer.RenderBeginTag(HtmlTextWriterTag.A);
            writer.WriteEncodedText(name ?? url);
            writer.RenderEndTag();
        }
    }
}

namespace Microsoft.ReportingServices
{
    // Pages import this namespace and use nothing from it.
    internal static class NamespaceHolder
    {
    }
}
