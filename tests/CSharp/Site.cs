using System;
using System.Net;
using System.Net.Http;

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
    }
}
