// Stands in for ComponentOne's licence check (C1.Util.Licensing): no licence can be had here, so it always refuses.
using System.ComponentModel;

namespace C1.Util.Licensing
{
    public static class ProviderInfo
    {
        /// <summary>Checks the licence of a licensed control: this stand-in holds no licence and refuses every one.</summary>
        public static void Validate(object instance)
        {
            throw new LicenseException(instance?.GetType(), instance, "No ComponentOne licence is available.");
        }
    }
}
