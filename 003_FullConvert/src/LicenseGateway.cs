/*
 * Static facade over one license service. Initialize stores the service and obtains a license, and
 * most later calls forward to it. Activation recording and deactivation also send telemetry
 * events.
 */
using System.Xml;
using Util;
using Util.DesktopLicensing;
using Util.Telemetry;
using Util.Telemetry.Events;
using static Util.Helper;
using static Util.AppName;

internal static class LicenseGateway
{
    /// <summary>
    /// Null until Initialize runs, so every member that forwards to the instance needs Initialize
    /// called first.
    /// </summary>
    private static LicenseService service;

    internal static void Initialize(LicenseService licenseService)
    {
        service = licenseService;

        service.ObtainLicense();
    }
    
    /// <summary>
    /// LoadXmlDocument and ReadValue call static service members, so they work before Initialize.
    /// </summary>
    internal static XmlDocument LoadXmlDocument(string path) => LicenseService.LoadXml(path);
    
    internal static string ReadValue(string key) => LicenseService.ReadValue(key);
    
    internal static void RecordLicenseActivation(LicenseInfo info, bool isNew)
    {
        if(info.IsValidToRun)
            TelemetrySvc.Send(new LicenseActivateEvent(info.ActivationCode, isNew, info.IsValidToRun));
        else
            TelemetrySvc.Send(new LicenseErrorEvent(info.ActivationCode, isNew, "Unable to save the license on this PC"));
        
        // The license is cached whether it is valid or not; only the telemetry event differs.
        service.CacheSave(info);
    }
    
    internal static void ClearCache() => service.CacheDelete();

    internal static AppInfo GetCachedLicense() => service.GetCachedLicense();

    internal static void ResetState() => service.ObtainLicense();

    internal static Task<(bool success, ResultTuple r, LicenseInfo info)> ValidateLicenseAsync(string code, LicensingAction action) =>
        service.ValidateLicense(code, action);

    internal static Task<LicenseInfo> FetchLicenseInfoAsync(string code) => service.CheckLicense(code);

    internal static Task<ResultTuple> ActivateLicenseAsync(string code) => service.ActivateLicense(code);

    internal static Task<ResultTuple> DeactivateLicenseAsync(string code)
    {
        // The event is sent before deactivation is attempted, so it goes out even when
        // deactivation fails.
        TelemetrySvc.Send(new LicenseDeactivateEvent(code));
        return service.DeactivateLicense(code);
    }
}
