using System;
using System.Net;
using System.Net.Http;

// The tests share one database and, once one runs inside a request, one configuration: one at a time.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace Tests
{
    /// <summary>The started applications (test.sh sets CU_BASE_URL and CU_DSN).</summary>
    public static class Site
    {
        public static readonly string BaseUrl = (Environment.GetEnvironmentVariable("CU_BASE_URL") ?? "http://127.0.0.1:8080").TrimEnd('/');
        public static readonly string Dsn = Environment.GetEnvironmentVariable("CU_DSN") ?? "Data Source=127.0.0.1,1433;Initial Catalog=cu;User ID=cu;Password=cu;Enlist=false";

        /// <summary>Inside a request Mono reads the settings from the application's web.config for the whole
        /// process: the application folder is then the test folder, whose web.config test.sh writes from test.config.</summary>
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
    }
}
