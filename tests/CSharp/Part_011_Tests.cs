using Xunit;

namespace Tests
{
    /// <summary>011's property controls (CUPropField in a BaseUserControl) on the public site's template
    /// /templates/contentproperty.aspx, showing the saved properties of the seed's news pages.</summary>
    public class Part_011_Tests
    {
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
            Assert.Contains("<h1 class=\"name\">Zweite Meldung</h1>", Page("Page_id=2903&Lang=0"));
        }

        [Fact]
        public void PropertyFields_OfAPageWithoutProperties_AreEmptySpans()
        {
            Assert.Contains("<h1 class=\"name\"><span class=\"content-property-empty\"></span></h1>", Page("Page_id=2901&Lang=0"));
        }
    }
}
