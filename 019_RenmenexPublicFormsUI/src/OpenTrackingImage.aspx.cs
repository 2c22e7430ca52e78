/*
 * Answers an open-tracking request with a 1×1 GIF and records the open. A positive integer "ndc"
 * records a notification open with user agent, host address and browser details. Otherwise a
 * non-empty "cdid" records a delivery open with the trimmed user agent. If recording throws, the
 * pixel turns red instead of transparent, and the image is still returned.
 */
using System;
using System.Drawing;   
using System.Drawing.Imaging;

namespace Renmenex.PublicForms.UI
{
    /// <summary>
    /// Page for the PublicForms open tracking
    /// </summary>
	public partial class OpenTrackingImage : System.Web.UI.Page
	{

        Utility Utility = new Utility();

		protected void Page_Load(object sender, EventArgs e)
		{
			Bitmap img = new Bitmap(1, 1);
			
            img.SetPixel(0, 0, System.Drawing.Color.Transparent);
            // Defaults to "", which means no delivery open is recorded unless "ndc" is present.
            string cdid = Utility.GetQueryString("cdid", "");
            
            try
            {
                string userAgent = Request.UserAgent;
                // A null or empty user agent becomes "" and a long one is cut to 254 characters;
                // the notification call below still receives Request.UserAgent unchanged.
                if (string.IsNullOrEmpty(userAgent))
                {
                    userAgent = "";
                }
                else if (userAgent.Length > 254)
                {
                    userAgent = userAgent.Substring(0, 254);
                }


                string deliveryContactID = Utility.GetQueryString("ndc", "");
                int ndcid = 0;
                // Only a positive integer "ndc" selects the notification path; otherwise "cdid" is
                // tried.
                if (int.TryParse(deliveryContactID, out ndcid) && ndcid > 0)
                {
                    Utility.SaveNotificationDeliveryOpen(ndcid,
                        Request.UserAgent,
                        Request.UserHostAddress,
                        Request.Browser.MobileDeviceModel,
                        Request.Browser.MobileDeviceManufacturer,
                        Request.Browser.Crawler
                    );
                }
                else if (cdid != "")
                {
                    // Passes cdid as the first argument and "0" for the delivery and contact IDs.
                    Utility.SaveDeliveryOpen(cdid, "0", "0", userAgent);
                }
            }
            catch
            {
                // Red marks a failed recording in the returned pixel.
                img.SetPixel(0, 0, System.Drawing.Color.Red);
                
            }

			// The content type is set before the bitmap is written to the output stream as GIF.
			Response.ContentType = "image/gif";
			img.Save(Response.OutputStream, ImageFormat.Gif);
			// Disposed only after saving, since Save reads the bitmap.
			img.Dispose();

		}
	}
}
