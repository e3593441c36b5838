extern alias engine;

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
    private static LicenseCache service;

    internal static void Initialize(LicenseCache licenseService)
    {
        service = licenseService;

        service.LoadCachedLicense();
        PublishLicenseState();
    }

    /// <summary>
    /// The licence service (004's LicenseCache, through LicenseInfo.BuildActiveLicense) writes the
    /// licence into the engine's AppState; the screens read this part's AppState, which holds the
    /// same facts under other names. Copied after every call that loads, records or resets a licence.
    /// </summary>
    private static void PublishLicenseState()
    {
        AppState.SetIsLicensed(engine::AppState.IsLoaded());
        AppState.SetIsRunning(engine::AppState.IsActive());
        AppState.SetLicenseKey(engine::AppState.GetVersionText() ?? string.Empty);
        AppState.SetLicenseOwner(engine::AppState.GetTitle() ?? string.Empty);
        AppState.SetLicenseEmail(engine::AppState.GetSubtitle() ?? string.Empty);
        AppState.SetProductEdition(engine::AppState.GetAuthorName() ?? string.Empty);
        AppState.SetConnectionString(engine::AppState.GetConnectionText() ?? string.Empty);
        AppState.SetLicenseIssued(engine::AppState.GetStartTime());
        AppState.SetLicenseExpiry(engine::AppState.GetEndTime());
        AppState.SetIsPremium(engine::AppState.IsBusy());
        AppState.SetIsSupportActive(engine::AppState.GetEndTime().Date >= DateTime.Today);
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
        PublishLicenseState();
    }
    
    internal static void ClearCache()
    {
        service.CacheDelete();
        PublishLicenseState();
    }

    internal static AssemblyIdentity GetCachedLicense() => service.GetHost();

    internal static void ResetState()
    {
        service.LoadCachedLicense();
        PublishLicenseState();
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
