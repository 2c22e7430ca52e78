/*
 * Builds the request URL with both address and key escaped, downloads the reply as UTF-8 text and
 * lets Json.NET map it onto the nested response classes, whose lowercase property names match the
 * JSON fields.
 */
using System;
using System.Collections.Generic;
using System.Net;
using Newtonsoft.Json;

namespace Renmenex.ContentUpdate
{
  /// <summary>
  /// Looks an address up with the Google Geocoding web service (JSON); the answer's
  /// results[0].geometry.location holds lat and lng.
  /// </summary>
  public static class Geolocation
  {
    private const string GeocodeUrl = "https://maps.googleapis.com/maps/api/geocode/json?address={0}&key={1}";

    public static GeocodeResponse GetLatLongByAddress(string address, string apiKey)
    {
      using (var webClient = new WebClient())
      {
        webClient.Encoding = System.Text.Encoding.UTF8;
        // A null key becomes an empty string because EscapeDataString throws on null. A failed
        // download surfaces as WebClient's exception.
        var json = webClient.DownloadString(string.Format(GeocodeUrl, Uri.EscapeDataString(address), Uri.EscapeDataString(apiKey ?? "")));
        return JsonConvert.DeserializeObject<GeocodeResponse>(json);
      }
    }

    /// <summary>
    /// Only the fields read here are declared, and Json.NET ignores the rest of the reply.
    /// </summary>
    public class GeocodeResponse
    {
      public string status { get; set; }
      public List<GeocodeResult> results { get; set; }
    }

    public class GeocodeResult
    {
      public GeocodeGeometry geometry { get; set; }
    }

    public class GeocodeGeometry
    {
      public GeocodeLocation location { get; set; }
    }

    public class GeocodeLocation
    {
      public double lat { get; set; }
      public double lng { get; set; }
    }
  }
}
