using System;
using Xunit;

namespace Tests
{
    /// <summary>011's preview lists on the public template /templates/contentproperty.aspx: each entry of the news list
    /// (2901) is its page's "only content" sub-page (2906, 2907; /templates/page_onlyContent.aspx), which the lists fetch
    /// from the request's host on port 80, as the code is.</summary>
    public class Part_011_Preview_Tests
    {
        [Fact]
        public void PreviewLists_ShowEachEntrysOnlyContentPage_WhenTheSiteIsOnPort80()
        {
            using (var client = Site.Client())
            {
                Assert.Contains("<h2>Erste Meldung: Forschung</h2>", client.GetStringAsync("templates/page_onlyContent.aspx?page_id=2906&Lang=0&Preview=true&new=true").Result);
                Assert.DoesNotContain("Forschung", client.GetStringAsync("templates/page_onlyContent.aspx?page_id=987654&Lang=0&Preview=true&new=true").Result);
                string page = client.GetStringAsync("templates/contentproperty.aspx?Page_id=2902&Lang=0").Result;
                if (new Uri(Site.BaseUrl).Port == 80)
                    Assert.Matches("<li class=\"highlight \" data-link=\"[^\"]*page_id=2903[^\"]*\" data-obj-id=\"2903\">\\s*<h2>Zweite Meldung: Forschung</h2>", page);
                else
                    Assert.DoesNotContain("<h2>", page);
            }
        }
    }
}
