/*
 * Reads the content-property template for the seeded news pages and checks its rendered markup by
 * exact substrings. Page opens a new client per request and returns the body as text. The tests
 * compare an English and a German page's property values and labels, the content lists' logged
 * result counts and saved settings, and a page without properties whose fields render as empty
 * spans and whose labels fall back to default names.
 */
using Xunit;

namespace Tests
{
    /// <summary>011's property controls (CUPropField, CUPropFieldStringRepeater, CUPropFieldLabel in a BaseUserControl, the
    /// content lists CUPageContentList, CUPageNewContentList, CUFlexibleContentList) on the
    /// public site's template /templates/contentproperty.aspx, showing the saved properties of the seed's news pages,
    /// their property set's labels and the news list (2901), its new entries (CUPageNewContentList) and its saved settings.</summary>
    public class Part_011_Tests
    {
        /// <summary>
        /// Each call creates and disposes its own client and blocks on the result, so the test
        /// methods stay synchronous.
        /// </summary>
        static string Page(string query)
        {
            using (var client = Site.Client())
                return client.GetStringAsync("templates/contentproperty.aspx?" + query).Result;
        }

        [Fact]
        public void PropertyFields_ShowTheSavedPropertiesOfThePage_InItsLanguage()
        {
            string english = Page("Page_id=2902&Lang=3");
            Assert.Contains("<h1 class=\"name\">First news</h1>", english);
            Assert.Contains("<p class=\"date\">2026-03-02</p>", english);
            Assert.Contains("<p class=\"themes\">Research</p>", english);
            Assert.Contains("<ul class=\"theme-list\"><li>Research</li></ul>", english);
            Assert.Contains("<p class=\"labels\">Name, Date</p>", english);
            string german = Page("Page_id=2903&Lang=0");
            Assert.Contains("<h1 class=\"name\">Zweite Meldung</h1>", german);
            Assert.Contains("<p class=\"labels\">Name, Datum</p>", german);
        }

        [Fact]
        public void ContentLists_CountTheListsEntries_AndTakeItsSavedSettings()
        {
            string page = Page("Page_id=2902&Lang=0");
            // The HTML comment after each list's opening tag logs the app root and the result
            // count; 2 is the number of seeded news entries, and the \r\n must match the page's
            // line break exactly.
            Assert.Contains("<ul class=\"news\"><!--\r\nContentListLog: appRoot:http://127.0.0.1, results: 2", page);
            Assert.Contains("<ul class=\"new\"><!--\r\nContentListLog: appRoot:http://127.0.0.1, results: 2", page);
            Assert.Contains("data-sort-by=\"Date desc\" data-page-size=\"10\"", page);
            Assert.Contains("<!--PageSize:10,SortBy:Date desc-->", page);
            Assert.Contains("data-type=\"related\" data-filter-by=\"\" data-sort-by=\"Date desc\" data-item-tag=\"li\" data-page-size=\"10\"", page);
        }

        [Fact]
        public void PropertyFields_OfAPageWithoutProperties_AreEmptySpans_WithDefaultLabels()
        {
            string page = Page("Page_id=2901&Lang=0");
            // An unset property renders as an empty span with the content-property-empty class
            // inside its heading.
            Assert.Contains("<h1 class=\"name\"><span class=\"content-property-empty\"></span></h1>", page);
            Assert.Contains("<p class=\"labels\">ContentName-0, DateContent-0</p>", page);
        }
    }
}
