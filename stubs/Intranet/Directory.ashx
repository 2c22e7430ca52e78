<%@ WebHandler Language="C#" Class="IntranetStandIn" %>
// Stand-in for the intranet's external command service that 029's DataController posts to (CU setting
// Intranet_WS_Root + /ExternalCommand/Ldap and /Notify): the real intranet and its directory (AD) can't be had here.
// "get AD data" answers the domain, groups and users of the data file directory.js; "update" fetches the exports
// of the data id from /ContentProperty as the intranet does and reports the status back (Data/PublishResult).
// TrackingSync/StartSyncUserAccess (013 Sync.ashx, path after Directory.ashx): the intranet's own tracking can't be had,
// so the sync finishes at once for a list of object ids and fails for anything else.
// Document/GetDocumentsToCleanUp and Document/DeletePhysicalFiles (005 CleanUpIntranetFiles): the files the intranet has
// published to the web server, here the public site's folder; the first lists the files under a path per folder, the second
// deletes the files it is given.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Web;

public class IntranetStandIn : IHttpHandler
{
    public bool IsReusable { get { return false; } }

    public void ProcessRequest(HttpContext context)
    {
        var command = context.Request.Form["CommandName"];
        context.Response.ContentType = "application/json";
        if (context.Request.PathInfo == "/TrackingSync/StartSyncUserAccess")
        {
            int id;
            var ids = (context.Request.QueryString["objIds"] ?? "").Split(',');
            context.Response.Write("{\"Finish\":" + (Array.TrueForAll(ids, i => int.TryParse(i, out id) && id > 0) ? "true" : "false") + "}");
            return;
        }
        if (context.Request.PathInfo == "/Document/GetDocumentsToCleanUp")
        {
            var root = context.Request.PhysicalApplicationPath;
            var folder = Path.Combine(root, (context.Request.Form["Path"] ?? "").Trim('/'));
            var documents = new Newtonsoft.Json.Linq.JObject();
            if (Directory.Exists(folder))
                foreach (var dir in new[] { folder }.Concat(Directory.GetDirectories(folder, "*", SearchOption.AllDirectories)))
                {
                    var files = Directory.GetFiles(dir).Select(Path.GetFileName).OrderBy(f => f, StringComparer.Ordinal).ToArray();
                    if (files.Length > 0) documents["/" + dir.Substring(root.Length).Trim('/') + "/"] = new Newtonsoft.Json.Linq.JArray(files);
                }
            context.Response.Write(new Newtonsoft.Json.Linq.JObject { { "IsSuccess", true }, { "Documents", documents } }.ToString());
            return;
        }
        if (context.Request.PathInfo == "/Document/DeletePhysicalFiles")
        {
            var answer = new Newtonsoft.Json.Linq.JArray();
            foreach (var resource in Newtonsoft.Json.Linq.JArray.Parse(context.Request.Form["Content"]))
            {
                var file = Path.Combine(context.Request.PhysicalApplicationPath, ((string)resource["Path"] ?? "").Trim('/'), (string)resource["FileName"]);
                var deleted = File.Exists(file);
                if (deleted) File.Delete(file);
                answer.Add(new Newtonsoft.Json.Linq.JObject { { "PublishedPageId", resource["PublishedPageId"] }, { "ObjId", resource["ObjId"] }, { "DeleteStatus", deleted ? 3 : 2 } });
            }
            context.Response.Write(answer.ToString());
            return;
        }
        if (command == "get AD data")
        {
            context.Response.Write(System.IO.File.ReadAllText(context.Server.MapPath("directory.js")));
        }
        else if (command == "update")
        {
            var param = Newtonsoft.Json.Linq.JObject.Parse(context.Request.Form["Params"]);
            var cu = string.Format("http://{0}/ContentProperty/Data/", context.Request.Url.Authority);
            var status = 3; // CommandStatus.Finished
            var hash = Uri.EscapeDataString(Renmenex.Utility.CUSecurity.__Encrypt(Newtonsoft.Json.JsonConvert.SerializeObject(new { Host = context.Request.Url.Host, Timestamp = DateTime.Now }), "renmenex-export"));
            try
            {
                var client = new WebClient();
                foreach (var type in (string)param["DataType"] == "contact" ? new[] { "contact" } : new[] { "code", "base" })
                    Newtonsoft.Json.Linq.JArray.Parse(client.DownloadString(cu + "Export?dataType=" + type + "&hash=" + hash));
            }
            catch (Exception)
            {
                status = 4; // CommandStatus.Error
            }
            new WebClient().DownloadString(string.Format("{0}PublishResult?dataId={1}&statusId={2}", cu, (int)param["DataId"], status));
            context.Response.Write("{\"IsSuccess\":" + (status == 3 ? "true" : "false") + "}");
        }
        else
        {
            context.Response.StatusCode = 400;
        }
    }
}
