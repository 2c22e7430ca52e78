/*
 * Shows a server report in the ReportViewer. The report name comes from the query string, and the
 * report server, folder and connection values come from settings. Five fixed parameters come
 * first, followed by every other query-string key as a report parameter of the same name. A lang
 * parameter with the default language is added when the query has none.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Microsoft.Reporting.WebForms;
using Renmenex.ContentUpdate;

namespace Renmenex.Reports.UI.tool.Reports
{
  /// <summary>
  /// Zusammenfassung für showreport.
  /// </summary>
  public class ShowReport : System.Web.UI.Page
  {
    protected HtmlForm form1;
    protected ReportViewer ReportViewer1;

    UtilityReport UtilityReport = new UtilityReport();
    protected void Page_Load(object sender, System.EventArgs e)
    {
      string report = Request.QueryString["report"];
      // Names containing a slash or backslash are rejected with status 400, so the name stays a
      // single path segment under the configured folder. For example, "nl_compare_overview"
      // becomes "/" + folder + "/nl_compare_overview".
      if (report != null && (report.IndexOf('/') >= 0 || report.IndexOf('\\') >= 0))
      {
        throw new HttpException(400, "Invalid report name.");
      }
      ReportViewer1.ServerReport.DisplayName = report;
      ReportViewer1.ServerReport.ReportPath = "/" + Utility.GetSettingValue("ReportFolder") + "/" + report;
      ReportViewer1.ServerReport.ReportServerUrl = new Uri(Utility.GetSettingValue("ReportServer"));
      ReportParameter param = new ReportParameter("owner", Utility.GetSettingValue("DBOwner"));
      ReportParameter param2 = new ReportParameter("ticket", UtilityReport.GetSession());
      // tf is the current absolute URL cut right after its last "aspx", which drops the query
      // string. For example, "…/showreport.aspx?report=x" becomes "…/showreport.aspx".
      ReportParameter param3 = new ReportParameter("tf", Request.Url.AbsoluteUri.ToString().Substring(0, Request.Url.AbsoluteUri.ToString().LastIndexOf("aspx") + 4));
      ReportParameter param4 = new ReportParameter("db", Utility.GetDatabase());
      ReportParameter param5 = new ReportParameter("server", Utility.GetSettingValue("dbserver"));
      ArrayList prmlist = new ArrayList();
      for (int i = 0; i < Request.QueryString.AllKeys.Length; i++)
      {
        string key = Request.QueryString.AllKeys[i];
        // Keys matching a fixed parameter name in any letter case are skipped, so the fixed values
        // are the only ones sent under those names. Null keys and "report" are skipped as well.
        if (key != null && key != "report" && !IsServerParameter(key))
        {
            prmlist.Add(new ReportParameter(Request.QueryString.AllKeys[i], Request.QueryString[Request.QueryString.AllKeys[i]]));
        }
      }

      if (Request.QueryString["lang"] == null || Request.QueryString["lang"] == "")
	  {
		prmlist.Add(new ReportParameter("lang", UtilCommon.GetDefaultLanguage().ToString()));
	  }

      // The fixed parameters take slots 0–4, and the query-string parameters follow in key order.
      ReportParameter[] param6 = new ReportParameter[prmlist.Count + 5];

      param6[0] = param;
      param6[1] = param2;
      param6[2] = param3;
      param6[3] = param4;
      param6[4] = param5;
      
      for(int i =0; i < prmlist.Count; i++)
        param6[i + 5] = ((ReportParameter)prmlist[i]);

      ReportViewer1.ServerReport.SetParameters(param6);

    }

    private static bool IsServerParameter(string key)
    {
      string[] names = { "owner", "ticket", "tf", "db", "server" };
      foreach (string name in names)
      {
        if (string.Equals(name, key, StringComparison.OrdinalIgnoreCase))
          return true;
      }
      return false;
    }
  }
}
