/*
 * Stores a point as two degree values that cannot change after construction. Both DistanceTo
 * overloads end in the same haversine computation, and the result is in kilometres, the unit of
 * the radius.
 */
using System;

namespace Renmenex.ContentUpdate
{
  public enum UnitOfLength { Kilometers }

  /// <summary>
  /// A point on the earth in degrees; DistanceTo gives the great-circle distance (haversine) to another point.
  /// </summary>
  public class Coordinates
  {
    private const double EarthRadiusKilometers = 6371.0;

    public double Latitude { get; private set; }
    public double Longitude { get; private set; }

    public Coordinates(double latitude, double longitude)
    {
      Latitude = latitude;
      Longitude = longitude;
    }

    public double DistanceTo(Coordinates target)
    {
      return DistanceTo(target, UnitOfLength.Kilometers);
    }

    public double DistanceTo(Coordinates target, UnitOfLength unitOfLength)
    {
      double dLat = ToRadians(target.Latitude - Latitude);
      double dLon = ToRadians(target.Longitude - Longitude);
      // The value a lies in 0..1. For two points on the equator 1° apart, dLat is 0 and a =
      // sin²(0.0087266) ≈ 7.6e-5, which gives about 111.2 km.
      double a = Math.Sin(dLat / 2) * Math.Sin(dLat / 2) +
                 Math.Cos(ToRadians(Latitude)) * Math.Cos(ToRadians(target.Latitude)) * Math.Sin(dLon / 2) * Math.Sin(dLon / 2);
      // The Atan2 term gives the central angle in radians, and multiplying by the radius turns it
      // into kilometres.
      return EarthRadiusKilometers * 2 * Math.Atan2(Math.Sqrt(a), Math.Sqrt(1 - a));
    }

    private static double ToRadians(double degrees)
    {
      return degrees * Math.PI / 180.0;
    }
  }
}
