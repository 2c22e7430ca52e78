/*
 * HTTP handler that streams a generated statistic back as an .xls download. It looks up the
 * statistic by the statid query value, finds the zip archive next to its output path, and extracts
 * the matching entry straight into the response without a temporary file. A non-numeric id or a
 * missing archive gets a plain-text message, and an unknown statistic gets an empty response.
 */
namespace Renmenex.StatisticUI {
using System.Collections.Generic;
using System.IO;
using System.Web;
using Ionic.Zip;

public class GetUnzip : IHttpHandler
{
    public void ProcessRequest(HttpContext context)
    {
        string statID = context.Request.QueryString["statid"];
        int id = 0;
        if (int.TryParse(statID, out id))
        {
            Dictionary<string, object> stat = UtilStat.LoadStat(id);
            if (stat.Count > 0)
            {
                string downloadFilename = stat["Output_FileName"].ToString() + ".xls";

                string Output_Path = OutputManager.GetOutputFullPath(context.Server.MapPath("~/"), stat);
                string Zip_Filename = Output_Path + ".zip";

                if (File.Exists(Zip_Filename))
                {
                    using (ZipFile zip = ZipFile.Read(Zip_Filename))
                    {
                        // The entry is named after the archive without its extension: an output
                        // path ending in 123 gives archive 123.zip holding entry 123.
                        ZipEntry e = zip[Path.GetFileNameWithoutExtension(Zip_Filename)];

                        context.Response.AppendHeader("Content-disposition", "attachment;filename=" + downloadFilename);
                        context.Response.AppendHeader("Content-Type", "application/xls");

                        e.Extract(context.Response.OutputStream);
                    }
                }
                else
                {
                    context.Response.ContentType = "text/plain";
                    context.Response.Write("File not found, statID=" + id);
                    return;
                }
            }
        }
        else
        {
            context.Response.ContentType = "text/plain";
            context.Response.Write("File not found");
        }
    }

    public bool IsReusable
    {
        get
        {
            return false;
        }
    }
}
}
