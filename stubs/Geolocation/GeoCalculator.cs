// Stands in for the Geolocation package (not served): great-circle distance between two coordinates.
using System;

namespace Geolocation
{
    public static class GeoCalculator
    {
        // Mean radius of the earth in each unit.
        private static double EarthRadius(DistanceUnit unit)
        {
            switch (unit)
            {
                case DistanceUnit.Miles: return 3958.7613;
                case DistanceUnit.NauticalMiles: return 3440.0695;
                case DistanceUnit.Kilometers: return 6371.0088;
                default: return 6371008.8;
            }
        }

        /// <summary>
        /// Haversine distance from origin to destination in the unit asked, rounded to decimalPlaces.
        /// </summary>
        public static double GetDistance(Coordinate origin, Coordinate destination, int decimalPlaces = 1, DistanceUnit distanceUnit = DistanceUnit.Miles)
        {
            double rad = Math.PI / 180;
            double dLat = (destination.Latitude - origin.Latitude) * rad;
            double dLon = (destination.Longitude - origin.Longitude) * rad;
            double a = Math.Pow(Math.Sin(dLat / 2), 2) +
                       Math.Cos(origin.Latitude * rad) * Math.Cos(destination.Latitude * rad) * Math.Pow(Math.Sin(dLon / 2), 2);
            double c = 2 * Math.Atan2(Math.Sqrt(a), Math.Sqrt(1 - a));
            return Math.Round(EarthRadius(distanceUnit) * c, decimalPlaces);
        }
    }
}
