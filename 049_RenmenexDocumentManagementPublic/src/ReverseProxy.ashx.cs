/*
 * Forwards a request to a web service whose root path comes from configuration, using the caller's
 * "parameter" value as the sub-path, and sends the response body and status back. The incoming
 * method and content type are reused, and a POST body is copied through. Every caught exception is
 * appended to a daily log, and all but the abort raised by Response.End set the backend's error
 * status or 502.
 */
using System;
using System.Configuration;
using System.IO;
using System.Net;
using System.Web;
using Renmenex.ContentUpdate.CUBusinessLogic;

namespace Renmenex.DocumentManagement.Public
{
    public class ReverseProxy : IHttpHandler
    {
        private const string ConfigKey_WebServiceForDocumentManagerRootPath = "WebServiceDocumentManagerRoot";

        public bool IsReusable
        {
            get
            {
                // The handler keeps no per-request instance fields, so ASP.NET may share one
                // instance across requests.
                return true;
            }
        }

        public void ProcessRequest(HttpContext context)
        {
            try
            {
                string docManagementRootPath = ConfigurationManager.AppSettings[ConfigKey_WebServiceForDocumentManagerRootPath];
                string webServiceRequestUrl = docManagementRootPath + "/" + context.Request["parameter"];
                // Uri normalises dot segments, so a parameter such as "../other" resolves above
                // the root, fails IsBaseOf and gets 400 before any backend call.
                if (!new Uri(docManagementRootPath + "/").IsBaseOf(new Uri(webServiceRequestUrl)))
                {
                    context.Response.StatusCode = (int)HttpStatusCode.BadRequest;
                    return;
                }

                HttpWebRequest webRequest = System.Net.WebRequest.Create(webServiceRequestUrl) as HttpWebRequest;
                webRequest.Method = context.Request.HttpMethod;
                webRequest.ContentType = context.Request.ContentType;

                // Only POST bodies are copied; other methods are forwarded without a body.
                if (webRequest.Method == "POST")
                {
                    using (Stream streamWriter = webRequest.GetRequestStream())
                    {
                        byte[] bytes = Helper.ReadToEnd(context.Request.InputStream);
                        // Write the bytes into request stream
                        streamWriter.Write(bytes, 0, bytes.Length);
                    }
                }

                using (HttpWebResponse webResponse = webRequest.GetResponse() as HttpWebResponse)
                {
                    using (StreamReader sr = new StreamReader(webResponse.GetResponseStream()))
                    {
                        // The whole backend reply is read as text and written out, so binary
                        // payloads pass through a character decoding.
                        string xmlResult = sr.ReadToEnd();
                        context.Response.Write(xmlResult);
                        context.Response.StatusCode = Convert.ToInt32(webResponse.StatusCode);
                    }
                }
                // Response.End raises ThreadAbortException, which lands in the catch below and is
                // logged there.
                context.Response.End();
            }
            catch (Exception ex)
            {
                string appDir = AppDomain.CurrentDomain.BaseDirectory;
                string ErrorLogDir = Path.Combine(appDir, "ErrorLogs");
                if (!Directory.Exists(ErrorLogDir))
                {
                    Directory.CreateDirectory(ErrorLogDir);
                }
                // One file per day, named with a dd-MM-yyyy date, opened in append mode so entries
                // accumulate.
                string logPath = Path.Combine(ErrorLogDir, "ErrorLog_" + DateTime.Now.Date.ToString("dd-MM-yyyy") + ".txt");
                using (StreamWriter sw = new StreamWriter(logPath, true))
                {
                    sw.WriteLine(DateTime.Now.ToString());
                    sw.WriteLine("Error message:" + ex.Message);
                    sw.WriteLine("StackTrace:" + ex.StackTrace);
                    sw.WriteLine("-----------------------------");
                }
                // For the abort from Response.End the status is left as already set.
                if (!(ex is System.Threading.ThreadAbortException))
                {
                    WebException webEx = ex as WebException;
                    HttpWebResponse errorResponse = webEx != null ? webEx.Response as HttpWebResponse : null;
                    // A WebException carrying an HTTP response passes on that status, while every
                    // other failure becomes 502 Bad Gateway.
                    context.Response.StatusCode = errorResponse != null ? Convert.ToInt32(errorResponse.StatusCode) : (int)HttpStatusCode.BadGateway;
                }
            }
        }
    }
}
