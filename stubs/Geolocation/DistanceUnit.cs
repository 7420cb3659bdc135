// Stands in for the Geolocation package (not served): the units a distance can be given in.
namespace Geolocation
{
    public enum DistanceUnit
    {
        Miles,
        NauticalMiles,
        Kilometers,
        Meters,
    }
}
