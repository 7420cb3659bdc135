// Stands in for the Geolocation package (not served): a point given by latitude and longitude in degrees.
namespace Geolocation
{
    public struct Coordinate
    {
        public double Latitude { get; set; }
        public double Longitude { get; set; }
    }
}
