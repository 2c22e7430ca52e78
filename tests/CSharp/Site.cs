using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;

// The tests share one database: one at a time. Every test reads its settings as an application does (Framework).
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]
[assembly: Xunit.TestFramework("Tests.Framework", "CSharpTests")]

namespace Tests
{
    /// <summary>Once code runs inside a request, Mono reads the settings of the whole process from the application's
    /// web.config: so every test runs as that application, from the start.</summary>
    public class Framework : Xunit.Sdk.XunitTestFramework
    {
        public Framework(Xunit.Abstractions.IMessageSink sink) : base(sink) { Site.AsWebApplication(); }
    }

    /// <summary>The started applications (test.sh sets CU_BASE_URL and CU_DSN).</summary>
    public static class Site
    {
        public static readonly string BaseUrl = (Environment.GetEnvironmentVariable("CU_BASE_URL") ?? "http://127.0.0.1:8080").TrimEnd('/');
        public static readonly string Dsn = Environment.GetEnvironmentVariable("CU_DSN") ?? "Data Source=127.0.0.1,1433;Initial Catalog=cu;User ID=cu;Password=cu;Enlist=false";

        /// <summary>The application folder is the test folder, whose web.config test.sh writes from test.config.</summary>
        public static void AsWebApplication()
        {
            AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory);
            AppDomain.CurrentDomain.SetData(".appVPath", "/");
            AppDomain.CurrentDomain.SetData(".:!MonoAspNetHostedApp!:.", "yes");
        }

        public static HttpClient Client(bool followRedirects = false, CookieContainer cookies = null)
        {
            var handler = new HttpClientHandler { AllowAutoRedirect = followRedirects, CookieContainer = cookies ?? new CookieContainer() };
            return new HttpClient(handler) { BaseAddress = new Uri(BaseUrl + "/"), Timeout = TimeSpan.FromSeconds(120) };
        }

        /// <summary>The first value that sql answers on the database at Dsn.</summary>
        public static object Scalar(string sql, params SqlParameter[] p)
        {
            using (var conn = new SqlConnection(Dsn))
            using (var cmd = new SqlCommand(sql, conn))
            {
                cmd.Parameters.AddRange(p);
                conn.Open();
                return cmd.ExecuteScalar();
            }
        }

        /// <summary>The same with the parameters as names and values: "@n", value, ... (null is NULL).</summary>
        public static object Scalar(string sql, params object[] nameValues)
        {
            var p = new List<SqlParameter>();
            for (int i = 0; i < nameValues.Length; i += 2) p.Add(new SqlParameter((string)nameValues[i], nameValues[i + 1] ?? DBNull.Value));
            return Scalar(sql, p.ToArray());
        }

        /// <summary>The same with the values of @p0, @p1, ... in order.</summary>
        public static object ScalarP(string sql, params object[] values)
        {
            var p = new SqlParameter[values.Length];
            for (int i = 0; i < values.Length; i++) p[i] = new SqlParameter("@p" + i, values[i]);
            return Scalar(sql, p);
        }

        /// <summary>The id of the row that the INSERT sql makes.</summary>
        public static int NewId(string sql, params SqlParameter[] p) { return Convert.ToInt32(Scalar(sql + "; SELECT @@IDENTITY", p)); }

        public static int NewId(string sql, params object[] nameValues) { return Convert.ToInt32(Scalar(sql + "; SELECT @@IDENTITY", nameValues)); }

        public static int NewIdP(string sql, params object[] values) { return Convert.ToInt32(ScalarP(sql + "; SELECT @@IDENTITY", values)); }

        /// <summary>A new CU object under parentId (a relation of that type and status); returns its id.</summary>
        public static int NewObj(string name, int classId, int parentId, int status = 1, int type = 1)
        {
            int id = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, @c, @n)", "@n", name, "@c", classId);
            Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (@p, @o, @t, @s, 1)", "@p", parentId, "@o", id, "@t", type, "@s", status);
            return id;
        }

        /// <summary>The object's property of that name in language 0.</summary>
        public static void SetProperty(int objId, string name, string value)
        {
            Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) " +
                   "SELECT @o, obj_prop_field_id, 0, @v FROM OBJ_PROP_FIELD WHERE propertyname = @n", "@o", objId, "@n", name, "@v", value);
        }

        public static string Unique(string prefix, int length = 8) { return prefix + Guid.NewGuid().ToString("N").Substring(0, length); }

        public static string Html(HttpResponseMessage response)
        {
            Assert.Equal(HttpStatusCode.OK, response.StatusCode);
            return response.Content.ReadAsStringAsync().Result;
        }

        /// <summary>A client of the CU back end with the cookie of the administrator's login (013's Login.aspx).</summary>
        public static HttpClient Admin()
        {
            var client = Client(false, new CookieContainer());
            string login = Html(client.GetAsync("ContentUpdate/tool/Login.aspx").Result);
            var done = client.PostAsync("ContentUpdate/tool/Login.aspx", new FormUrlEncodedContent(Form(login,
                "Login1$UserName", "admin", "Login1$Password", "admin", "Login1$LoginButton", "Login"))).Result;
            Assert.Equal(HttpStatusCode.Found, done.StatusCode);
            return client;
        }

        /// <summary>What a browser posts back from the page: its inputs (checked boxes and radios only, no buttons), each
        /// list's selected option, with changes.</summary>
        public static Dictionary<string, string> Form(string page, params string[] changes)
        {
            var fields = new Dictionary<string, string>();
            foreach (Match m in Regex.Matches(page, "<input([^>]*)>"))
            {
                var name = Regex.Match(m.Groups[1].Value, "name=\"([^\"]+)\"");
                var value = Regex.Match(m.Groups[1].Value, "value=\"([^\"]*)\"");
                string type = Regex.Match(m.Groups[1].Value, "type=\"([^\"]+)\"").Groups[1].Value;
                if (!name.Success || type == "submit" || type == "image" || ((type == "checkbox" || type == "radio") && !m.Value.Contains("checked"))) continue;
                fields[name.Groups[1].Value] = WebUtility.HtmlDecode(value.Groups[1].Value);
            }
            foreach (Match m in Regex.Matches(page, "<select name=\"([^\"]+)\"[^>]*>(.*?)</select>", RegexOptions.Singleline))
            {
                var option = Regex.Match(m.Groups[2].Value, "<option selected=\"selected\" value=\"([^\"]*)\"");
                if (!option.Success) option = Regex.Match(m.Groups[2].Value, "<option[^>]*value=\"([^\"]*)\"");
                if (option.Success) fields[m.Groups[1].Value] = WebUtility.HtmlDecode(option.Groups[1].Value);
            }
            for (int i = 0; i < changes.Length - 1; i += 2) fields[changes[i]] = changes[i + 1];
            return fields;
        }

        /// <summary>The values a browser posts back from the page: hidden and text fields (every radio), checked boxes
        /// ("on" without a value), the selected options.</summary>
        public static Dictionary<string, string> Fields(string html)
        {
            var f = new Dictionary<string, string>();
            foreach (Match m in Regex.Matches(html, "<input([^>]*)>"))
            {
                string a = m.Groups[1].Value, type = Attr(a, "type") ?? "text", name = Attr(a, "name");
                if (name == null || type == "submit" || type == "image" || (type == "checkbox" && !a.Contains("checked"))) continue;
                f[name] = Attr(a, "value") ?? (type == "checkbox" ? "on" : "");
            }
            foreach (Match m in Regex.Matches(html, "<select[^>]*name=\"([^\"]*)\"[^>]*>(.*?)</select>", RegexOptions.Singleline))
            {
                var o = Regex.Match(m.Groups[2].Value, "<option selected=\"selected\" value=\"([^\"]*)\"");
                if (!o.Success) o = Regex.Match(m.Groups[2].Value, "<option[^>]*value=\"([^\"]*)\"");
                if (o.Success) f[WebUtility.HtmlDecode(m.Groups[1].Value)] = WebUtility.HtmlDecode(o.Groups[1].Value);
            }
            return f;
        }

        static string Attr(string tag, string name)
        {
            var m = Regex.Match(tag, "\\b" + name + "=\"([^\"]*)\"");
            return m.Success ? WebUtility.HtmlDecode(m.Groups[1].Value) : null;
        }

        /// <summary>Loads the page, then posts its Fields back with the given values (null leaves a field out) and the
        /// button that was pressed.</summary>
        public static HttpResponseMessage PostBack(HttpClient client, string url, params string[] values)
        {
            var page = client.GetAsync(url).Result;
            Assert.Equal(HttpStatusCode.OK, page.StatusCode);
            var f = Fields(page.Content.ReadAsStringAsync().Result);
            for (int i = 0; i < values.Length; i += 2)
                if (values[i + 1] == null) f.Remove(values[i]); else f[values[i]] = values[i + 1];
            return client.PostAsync(url, new FormUrlEncodedContent(f)).Result;
        }
    }
}
