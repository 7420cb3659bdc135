// Stands in for the Geolocation package (not served): checks a coordinate lies inside the earth's bounds.
namespace Geolocation
{
    public static class CoordinateValidator
    {
        public static bool Validate(double latitude, double longitude)
        {
            return latitude >= -90 && latitude <= 90 && longitude >= -180 && longitude <= 180;
        }
    }
}
