/*
 * Holds the details of an activated license and pushes them into shared application state, then
 * into telemetry and the updater. BuildActiveLicense copies license fields into AppState setters,
 * derives a few flags from the Sku and the maintenance date, and then reads values back from
 * AppState to configure telemetry and updates. IsValidActivationCodeFormat is a standalone check
 * that matches a trimmed code against a pattern loaded from ResourceStrings.
 */
using System.Text.RegularExpressions;

namespace Util.DesktopLicensing;

public partial class LicenseInfo
{
    private bool serverValidToRun;
    internal string AppName = string.Empty;

    public LicenseInfo()
    {
    }

    /// <summary>
    /// The licence server's address. A setting, so that a run or a test can point it at this
    /// machine (127.0.0.1).
    /// </summary>
    internal static string LicensingServer { get; set; } = ResourceStrings.GetString(-1948828948);

    internal string App { get; private set; }
    internal string AppPretty { get; private set; }
    internal string Sku { get; private set; }
    internal string LicenseName { get; private set; }
    internal string Licensee { get; private set; }
    internal string LicenseeEmail { get; private set; }
    internal DateTime Expires { get; private set; }
    /// <summary>
    /// There is a two-day grace period after Expires. For example, if Expires is the 10th at noon,
    /// Expired becomes true only after the 12th at noon.
    /// </summary>
    internal bool Expired => DateTime.Now > Expires.AddDays(2d);
    internal string ActivationCode { get; private set; }
    internal bool IsTrial { get; private set; }
    internal bool Enabled { get; set; }
    internal bool Verified { get; private set; }
    internal bool OnlineStartupRequired { get; private set; }
    internal string MachineMd5 { get; private set; }
    internal string StrActivationReqTime { get; set; }
    internal string Description { get; private set; }
    internal DateTime Maintenance { get; private set; }
    internal string ServerResponse { get; private set; }

    /// <summary>
    /// All AppState setters must run before the telemetry and updater calls at the end, because
    /// those calls read their inputs back from AppState rather than from licInfo.
    /// </summary>
    internal static void BuildActiveLicense(LicenseInfo licInfo)
    {
        string separator = ResourceStrings.GetString(-1948806353);

        AppState.SetActive(licInfo.IsTrial);
        AppState.SetTitle(licInfo.Licensee);
        AppState.SetSubtitle(licInfo.LicenseeEmail);
        AppState.SetAuthorName(licInfo.LicenseName);
        AppState.SetVersionText(licInfo.ActivationCode);
        AppState.SetLoaded(licInfo.IsValidToRun);
        AppState.SetSourcePath(Helper.AssemblyFullVersion);
        // If separator is an empty string, Replace throws, so the value from ResourceStrings must
        // be non-empty.
        AppState.SetConnectionText(licInfo.LicenseName.Replace(separator, string.Empty));
        AppState.SetTargetPath(licInfo.LicenseName + separator + Helper.AssemblyShortVersion);
        AppState.SetOutputPath(licInfo.LicenseName + separator + Helper.AssemblyFullVersion);
        AppState.SetStartTime(licInfo.Expires);
        AppState.SetEndTime(licInfo.Maintenance);
        AppState.SetUserName(licInfo.App);
        AppState.SetServerName(licInfo.AppPretty);
        AppState.SetDatabaseName(licInfo.LicenseName);
        AppState.SetErrorText(licInfo.Sku);
        AppState.SetReadOnly(licInfo.IsValidToRun);
        // Dirty is true only when the maintenance year is exactly 2999.
        AppState.SetDirty(licInfo.Maintenance.Year == 2999);

        // For example, the Sku "A-B-C" gives first "A" and second "B". A Sku with no dash gives
        // one part, so Cancelled and Busy are left unchanged.
        string[] skuParts = licInfo.Sku.Split('-', StringSplitOptions.None);
        if (skuParts.Length >= 2)
        {
            string first = skuParts[0];
            string second = skuParts[1];
            AppState.SetCancelled(first == ResourceStrings.GetString(-1948829041));
            AppState.SetBusy(second == ResourceStrings.GetString(-1948829056));
        }

        // Telemetry gets the activation code, the Sku and the trial flag through the AppState
        // getters. The updater gets the activation code.
        Util.Telemetry.TelemetrySvc.SetupContext(AppState.GetVersionText(), AppState.GetErrorText(), AppState.IsActive());
        Util.Update.Updater.Setup(AppState.GetVersionText());
    }

    public static bool IsValidActivationCodeFormat(string activationCode)
    {
        // This early return also protects the Trim call below from a null input.
        if (string.IsNullOrWhiteSpace(activationCode))
        {
            return false;
        }

        // A new Regex is built on every call. Leading and trailing whitespace is ignored because
        // the code is trimmed before matching.
        var regex = new Regex(ResourceStrings.GetString(-1948829455));
        return regex.IsMatch(activationCode.Trim());
    }
}
