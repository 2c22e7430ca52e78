using System.Net;
using Xunit;

namespace Tests
{
    /// <summary>040 Renmenex.NewsletterImage on the public site: ImagePreview.ashx encrypts its plain parameters and sends
    /// on to Image.ashx?code=, which draws the salutation as a PNG (the key: appSetting PublicKeyBarcode).</summary>
    public class Part_040_Tests
    {
        [Fact]
        public void SalutationPreviewIsDrawnAsAPng()
        {
            using (var client = Site.Client())
            {
                var preview = client.GetAsync("ImagePreview.ashx?fs=20&t=Hallo%20Pia&w=200&h=40").Result;
                Assert.Equal(HttpStatusCode.Found, preview.StatusCode);
                string location = preview.Headers.Location.OriginalString;
                Assert.StartsWith("/Image.ashx?code=", location);
                Assert.DoesNotContain("Hallo", location);

                var image = client.GetAsync(location.TrimStart('/')).Result;
                Assert.Equal(HttpStatusCode.OK, image.StatusCode);
                Assert.Equal("image/png", image.Content.Headers.ContentType.MediaType);
                byte[] png = image.Content.ReadAsByteArrayAsync().Result;
                Assert.Equal(new byte[] { 0x89, (byte)'P', (byte)'N', (byte)'G' }, new[] { png[0], png[1], png[2], png[3] });
            }
        }
    }
}
