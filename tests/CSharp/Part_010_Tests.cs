/*
 * Checks the redirect list: archive/news.html answers 301 with the exact Location
 * /newsletter/archive.aspx, while the unlisted archive/other.html may answer anything but 301.
 */
using System.Net;
using Xunit;

namespace Tests
{
    public class Part_010_Tests
    {
        [Fact]
        public void ListedUrlAnswers301WithTargetAndOthersPassThrough()
        {
            using (var client = Site.Client())
            {
                var moved = client.GetAsync("archive/news.html").Result;
                Assert.Equal(HttpStatusCode.MovedPermanently, moved.StatusCode);
                Assert.Equal("/newsletter/archive.aspx", moved.Headers.Location.OriginalString);

                var other = client.GetAsync("archive/other.html").Result;
                Assert.NotEqual(HttpStatusCode.MovedPermanently, other.StatusCode);
            }
        }
    }
}
