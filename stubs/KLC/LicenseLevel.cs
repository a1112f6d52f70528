// Stand-in for the licensing client library (ValnoRex KLC), which cannot be had here.
namespace Galtarix.ValnoRex.KLC
{
    /// <summary>
    /// Licence levels: the capture levels batch to evolution (the values Capture reports), then
    /// the VRS levels, ordered from Desktop up to Production.
    /// </summary>
    public enum LicenseLevel
    {
        none = 0,
        batch = 2,
        distributed = 4,
        enterprise = 8,
        evolution = 16,
        NoLicense = 32,
        Desktop,
        Workgroup,
        Production
    }
}
