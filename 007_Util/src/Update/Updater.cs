using System.Diagnostics;
using System.Text;
using System.Text.Json.Serialization;
using Util.Extensions;
using Util.Helpers;
using Util.Telemetry;
using Util.Telemetry.Events;

namespace Util.Update;

/// <summary>
/// Application updater.
/// </summary>
public static partial class Updater
{
    /// <summary>
    /// Path of the temporary folder for holding the downloaded installer
    /// </summary>
    private static readonly string installerDownloadFolder = Path.Combine(FileHelper.AppDirTemp, nameof(Util));

    /// <summary>
    /// License Code of the user
    /// </summary>
    private static string? licenseCode;

    /// <summary>
    /// Version data from the server
    /// </summary>
    private static VersionData versionData = new();

    /// <summary>
    /// Cancellation token source for the installer download task
    /// </summary>
    private static CancellationTokenSource? tokenSource;

    /// <summary>
    /// Setups the updater with the specified license code
    /// </summary>
    /// <param name="licenseCode">License Code</param>
    public static void Setup(string licenseCode)
    {
        Updater.licenseCode = licenseCode;
    }

    /// <summary>
    /// Checks for updates
    /// </summary>
    /// <param name="autoDownload">Indicates whether to automatically download the update</param>
    /// <param name="autoInstall">Indicates whether to automatically install/update</param>
    public static async ValueTask CheckForUpdates(bool autoDownload = false, bool autoInstall = false)
    {
        /* Prevent the async check method from getting called again when busy */
        if (IsBusy || licenseCode.IsNullOrWhiteSpace())
            return;

        UpdateVersionInfo = null;
        UpdateProgress = null;
        UpdateError = null;

        /* Acquire server's version data */
        await GetVersionData();

        /* Download installer if allowed and has an update available */
        if (autoDownload)
            await DownloadInstaller();

        /* Run the installer if allowed */
        if (autoInstall)
            await InstallUpdate();

        UpdateProgress = null;
    }

    /// <summary>
    /// Fetches the version data from the server
    /// </summary>
    private static async ValueTask GetVersionData()
    {
        IsCheckingForUpdate = true;
        UpdateProgress = $"Checking for updates. Please wait...";
        UpdateVersionInfo = null;

        try
        {
            string json = await WebHelper.GetString($"{ApiAddress}/license/check?licenseCode={licenseCode}&appVersion={Helper.AssemblyFullVersion}");
            /* Parse the version data */
            VersionData data = json.FromJson<VersionData>() ?? new VersionData();

            if (data.LatestDownloadableVersion is { } latestVersion && latestVersion.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0)
                throw new InvalidDataException("Invalid version data received from the server.");

            versionData = data;

            if (versionData.BuildsSince > 0)
            {
                IsUpdateAvailable = true;
                IsMaintenanceExpired = true;

                UpdateVersionInfo = $"{Helper.Pluralize(versionData.BuildsSince, "new version")} available. Please update to continue using {AppName}.";
            }
            else
            {
                IsUpdateAvailable = false;
                IsMaintenanceExpired = false;

                UpdateVersionInfo = $"Your license is valid for the current version of {AppName}. No new updates are available.";
            }
        }
        catch (Exception ex)
        {
            Helper.DebugLog(ex);
            UpdateError = ex.Message;
        }
        finally
        {
            IsCheckingForUpdate = false;
        }
    }

    /// <summary>
    /// Downloads the installer for the new version if any updates are available
    /// </summary>
    private static async ValueTask DownloadInstaller()
    {
        if (!IsUpdateAvailable || IsInstallerDownloaded)
            return;

        IsDownloadingUpdate = true;
        tokenSource = new CancellationTokenSource();
        UpdateProgress = "Downloading update...";

        try
        {
            await WebHelper.DownloadFile(
                $"{ApiAddress}/license/download?licenseCode={licenseCode}",
                InstallerName,
                installerDownloadFolder,
                tokenSource.Token,
                (done, total) =>
                {
                    UpdateProgress = total > 0 ?
                        $"{Helper.ByteUnitSizeCombined((double)done)} / {Helper.ByteUnitSizeCombined((double)total)}" :
                        Helper.ByteUnitSizeCombined((double)done);
                });
        }
        catch (Exception ex)
        {
            TelemetrySvc.Send(new AppErrorEvent(ex));
            UpdateError = "The download has failed...exiting..." + Environment.NewLine + "Please try downloading the latest version from the website.";
        }
        finally
        {
            tokenSource!.Dispose();
            tokenSource = null;
            IsDownloadingUpdate = false;
        }
    }

    public static void CancelDownload() => tokenSource?.Cancel();

    /// <summary>
    /// Tries to run the installer process if file is available
    /// </summary>
    private static async ValueTask InstallUpdate()
    {
        if (!IsInstallerDownloaded)
            return;

        try { Process.Start(InstallerFilepath); Environment.Exit(0); }
        catch (Exception ex)
        {
            Helper.DebugLog(ex);

            /* Try again through the shell with elevation */
            try { Process.Start(new ProcessStartInfo(InstallerFilepath) { UseShellExecute = true, Verb = "runas" }); Environment.Exit(0); }
            catch (Exception ex2)
            {
                Helper.DebugLog(ex2);
                UpdateError = $"Installation failed. Try installing manually from File Explorer.{Environment.NewLine}Downloaded installer at: {InstallerFilepath}";
            }
        }
    }

    /// <summary>
    /// Current version's filename for download
    /// </summary>
    private static string InstallerName => $"setup_{Helper.AppName.ToEnumMember<AppName>()}{versionData.LatestDownloadableVersion}.exe";

    /// <summary>
    /// Downloaded file path for the installer
    /// </summary>
    private static string InstallerFilepath => Path.Combine(installerDownloadFolder, InstallerName);

    public static bool IsCheckingForUpdate { get; private set; }

    public static bool IsDownloadingUpdate { get; private set; }

    /// <summary>
    /// Indicates whether the process is currently busy.
    /// </summary>
    public static bool IsBusy => IsCheckingForUpdate || IsDownloadingUpdate;

    /// <summary>
    /// Indicates whether an update is present for the current license.
    /// </summary>
    public static bool IsUpdateAvailable { get; private set; }

    public static bool IsMaintenanceExpired { get; private set; }

    /// <summary>
    /// Returns true if the latest installer has been downloaded.
    /// </summary>
    public static bool IsInstallerDownloaded => File.Exists(InstallerFilepath);

    /// <summary>
    /// Returns the update version info if any.
    /// </summary>
    public static string? UpdateVersionInfo { get; private set; }

    public static string? UpdateProgress { get; private set; }

    public static string? UpdateError { get; private set; }
}


public record VersionData
{
    /// <summary>
    /// Latest version that can be downloaded for your current license
    /// </summary>
    [JsonPropertyName("latest_downloadable_version")]
    public string? LatestDownloadableVersion { get; init; }

    [JsonPropertyName("builds_since")]
    public int BuildsSince { get; init; }
}
