/*
 * Static facade over one license service. Initialize stores the service and obtains a license, and
 * most later calls forward to it. Activation recording and deactivation also send telemetry
 * events.
 */
using System.Xml;
using Util;
using Util.DesktopLicensing;
using Util.Extensions;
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
    private static LicenseCache service;

    internal static void Initialize(LicenseCache licenseService)
    {
        service = licenseService;

        service.LoadCachedLicense();
        PublishLicenseState(CachedLicense());
    }

    /// <summary>
    /// The screens read this part's AppState. The licence service (004's LicenseCache) publishes a
    /// loaded licence into the engine's AppState through LicenseInfo.BuildActiveLicense; the same
    /// facts are copied here from the licence itself, read as BuildActiveLicense reads them. No
    /// licence, or one that is not verified and valid to run, leaves the program unlicensed.
    /// </summary>
    private static void PublishLicenseState(LicenseInfo info)
    {
        AppState.SetIsLicensed(info is { Verified: true, IsValidToRun: true });
        AppState.SetIsRunning(info?.IsTrial ?? false);
        AppState.SetLicenseKey(info?.ActivationCode ?? string.Empty);
        AppState.SetLicenseOwner(info?.Licensee ?? string.Empty);
        AppState.SetLicenseEmail(info?.LicenseeEmail ?? string.Empty);
        AppState.SetProductEdition(info?.LicenseName ?? string.Empty);
        AppState.SetConnectionString((info?.LicenseName ?? string.Empty).Replace(ResourceStrings.GetString(-1948806353), string.Empty));
        AppState.SetLicenseIssued(info?.Expires ?? default);
        AppState.SetLicenseExpiry(info?.Maintenance ?? default);
        AppState.SetIsSupportActive(info is not null && info.Maintenance.Date >= DateTime.Today);
        string[] skuParts = (info?.Sku ?? string.Empty).Split('-');
        AppState.SetIsPremium(skuParts.Length >= 2 && skuParts[1] == ResourceStrings.GetString(-1948829056));
    }

    /// <summary>The licence the service keeps in its cache, decoded; null when nothing is cached.</summary>
    private static LicenseInfo CachedLicense()
    {
        string cache = service.CacheFetch();
        if (!cache.HasContent()) return null;
        var info = new LicenseInfo();
        info.DecodeServerResponse(cache);
        return info;
    }
    
    /// <summary>
    /// LoadXmlDocument and ReadValue call static service members, so they work before Initialize.
    /// </summary>
    internal static XmlDocument LoadXmlDocument(string path) => LicenseCache.ParseXml(path);
    
    internal static string ReadValue(string key) => LicenseCache.EncodePayload(key);

    /// <summary>
    /// Whether pasted text is a licence server's answer: it is one when the service's decoder reads
    /// it as the licence document (offline and trial activation check the clipboard with this).
    /// </summary>
    internal static ResultTuple CheckServerResponse(string response)
    {
        try
        {
            return LicenseCache.ParseXml(response)?.DocumentElement is null
                ? ResultTuple.Failure("The text is not a licence server answer.", "Activation")
                : ResultTuple.Success;
        }
        catch (Exception ex)
        {
            return ResultTuple.Failure(ex, "The text is not a licence server answer.");
        }
    }
    
    internal static void RecordLicenseActivation(LicenseInfo info, bool isNew)
    {
        if(info.IsValidToRun)
            TelemetrySvc.Send(new LicenseActivateEvent(info.ActivationCode, isNew, info.IsValidToRun));
        else
            TelemetrySvc.Send(new LicenseErrorEvent(info.ActivationCode, isNew, "Unable to save the license on this PC"));
        
        // The license is cached whether it is valid or not; only the telemetry event differs.
        service.CacheSave(info);
        PublishLicenseState(info);
    }
    
    internal static void ClearCache()
    {
        service.CacheDelete();
        PublishLicenseState(null);
    }

    internal static AssemblyIdentity GetCachedLicense() => service.GetHost();

    internal static void ResetState()
    {
        service.LoadCachedLicense();
        PublishLicenseState(CachedLicense());
    }

    internal static Task<(bool success, ResultTuple r, LicenseInfo info)> ValidateLicenseAsync(string code, LicensingAction action) =>
        service.RunActionAsync(code, action);

    internal static Task<LicenseInfo> FetchLicenseInfoAsync(string code) => service.RefreshLicenseAsync(code);

    internal static Task<ResultTuple> ActivateLicenseAsync(string code) => service.ActivateAsync(code);

    internal static Task<ResultTuple> DeactivateLicenseAsync(string code)
    {
        // The event is sent before deactivation is attempted, so it goes out even when
        // deactivation fails.
        TelemetrySvc.Send(new LicenseDeactivateEvent(code));
        return service.DeactivateAsync(code);
    }
}
