/*
 * Turns a plain query string into an encrypted Image.ashx link. The query is stripped of every
 * '?', URL-decoded, given "&preview=true" at the end, encrypted with the same appSettings key that
 * Image uses, and the client is redirected to the result. Because ParseParameters keeps the first
 * occurrence of a key, a preview value already present in the query takes precedence.
 */
using System;
using System.Collections.Specialized;
using System.Drawing;
using System.Web;

namespace Renmenex.NewsletterImage
{
    public class ImagePreview : IHttpHandler
    {
        public void ProcessRequest(HttpContext context)
        {
            var privateKeyService = GetAppSettingValue(context, Constants.EncryptionKey);

            string query = HttpUtility.UrlDecode(context.Request.Url.Query.Replace("?", ""));
            var key = Security.Encrypt(query + "&preview=true", privateKeyService);

            var url = string.Format("Image.ashx?code={0}", key);

            context.Response.Status = "301 Moved Permanently";
            context.Response.Redirect(url);
        }

        public bool IsReusable
        {
            get { return false; }
        }

        private string GetAppSettingValue(HttpContext context, string key)
        {
            var appSettings = (NameValueCollection)context.GetSection("appSettings");
            return appSettings[key];
        }
    }
}
