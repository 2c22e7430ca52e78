/*
 * Serves the search helper page and fetches pages from this same site for it, optionally reduced
 * to a title and plain body text. GetUrlContent downloads the URL, using configured credentials if
 * they are set. When asked, it passes the HTML through StripHTML, which extracts a title and
 * strips markup from the body.
 */
using System;
using System.Configuration;
using System.Web.Mvc;
using Renmenex.ContentProperty.Web;
using System.Text;
using System.Text.RegularExpressions;
using NLog;

namespace Renmenex.ContentProperty.Web.Controllers
{
    public class SearchingHelperController : Controller
    {
        private static Logger _logger = LogManager.GetCurrentClassLogger();

        // GET: SearchingHelper
        public ActionResult Index()
        {
            return View();
        }

        public ActionResult GetUrlContent(string url, bool removeHtmlTag)
        {
            Uri uri;
            // Only absolute http or https URLs whose host and port match the current request are
            // fetched; anything else returns an empty response.
            if (!Uri.TryCreate(url, UriKind.Absolute, out uri) || (uri.Scheme != Uri.UriSchemeHttp && uri.Scheme != Uri.UriSchemeHttps) || uri.Authority != Request.Url.Authority)
                return Content("");
            var client = new System.Net.WebClient();
            client.Encoding = System.Text.Encoding.UTF8;
            string username = ConfigurationManager.AppSettings["SearchingHelper.Username"];
            string password = ConfigurationManager.AppSettings["SearchingHelper.Password"];
            // Credentials are set only when both app settings have non-blank values.
            if (!string.IsNullOrWhiteSpace(username) && !string.IsNullOrWhiteSpace(password))
            {
                client.Credentials = new System.Net.NetworkCredential(username, password);
            }

            try
            {
                string content = client.DownloadString(url);
                if (removeHtmlTag)
                {
                    string title;
                    content = StripHTML(content, out title);
                    // The stripped result is wrapped again in title and body tags, so the caller
                    // still receives markup.
                    content = string.Format("<title>{0}</title></h1><body>{1}</body>", title, content);
                }

                return Content(content);
            }
            catch (Exception ex)
            {
                // Download or stripping failures are logged by message only and return an empty
                // response, the same as a rejected URL.
                _logger.Error("GetUrlContent {0}", ex.Message);
            }

            return Content("");
        }

        protected string StripHTML(string inputHtml, out string title)
        {
            // Prefers the text of an element that carries a data-search-title attribute, then the
            // page's title element. Any tags inside the chosen title are removed.
            title = Regex.Match(inputHtml, @"\<.*data-search-title\b[^>]*\>\s*(?<Title>[\s\S]*?)\</.*\>", RegexOptions.IgnoreCase).Groups["Title"].Value;
            if (string.IsNullOrWhiteSpace(title))  // if data-search-title doesn't exist in page
            {
                title = Regex.Match(inputHtml, @"\<title\b[^>]*\>\s*(?<Title>[\s\S]*?)\</title\>", RegexOptions.IgnoreCase).Groups["Title"].Value;
            }
            if (!string.IsNullOrWhiteSpace(title)) title = System.Text.RegularExpressions.Regex.Replace(title, "<[^>]*>", string.Empty).Trim();

            // Only the inner content of the body is kept; a page with no body element yields an
            // empty string.
            inputHtml = Regex.Match(inputHtml, @"\<body\b[^>]*\>\s*(?<Body>[\s\S]*?)\</body\>", RegexOptions.IgnoreCase).Groups["Body"].Value;

            // Whole style, script, nav, header, footer, comment and xml blocks are removed before
            // the remaining tags, so their text never reaches the output. The style and xml
            // patterns match only tags written without attributes.
            inputHtml = System.Text.RegularExpressions.Regex.Replace(inputHtml, "<style>(.|\n)*?</style>", string.Empty);
            inputHtml = System.Text.RegularExpressions.Regex.Replace(inputHtml, @"<script[\w\W]*?</script>", string.Empty);
            inputHtml = System.Text.RegularExpressions.Regex.Replace(inputHtml, @"<nav[\w\W]*?</nav>", string.Empty);
            inputHtml = System.Text.RegularExpressions.Regex.Replace(inputHtml, "<header[\\w\\W]*?</header>", string.Empty);
            inputHtml = System.Text.RegularExpressions.Regex.Replace(inputHtml, "<footer[\\w\\W]*?</footer>", string.Empty);
            inputHtml = System.Text.RegularExpressions.Regex.Replace(inputHtml, @"<!--[\w\W]*?-->", string.Empty);
            inputHtml = System.Text.RegularExpressions.Regex.Replace(inputHtml, "<xml>(.|\\n)*?</xml>", string.Empty);
            inputHtml = System.Text.RegularExpressions.Regex.Replace(inputHtml, "<[^>]*>", string.Empty).Trim();

            // Collapses runs of two or more whitespace characters into one space. Example: the
            // body "<nav>Menu</nav><p>Hi   there</p>" becomes "Hi there".
            return System.Text.RegularExpressions.Regex.Replace(inputHtml, @"\s{2,}", " ").Replace("\r\n", string.Empty);

        }

    }
}
