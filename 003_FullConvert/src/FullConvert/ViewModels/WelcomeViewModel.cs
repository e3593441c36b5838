/*
 * Backs the welcome screen: it starts new projects, opens project files or recent entries through
 * ApplicationViewModel, and forwards service and web-page commands. It also checks for, downloads
 * and launches application updates. Update state lives in bindable flags (IsCheckingForUpdates,
 * IsDownloading, UpdateAvailable, MaintenanceExpired, CanDownload, CanInstall, UpdateInfo), each
 * of which raises PropertyChanged only when its value changes. GetVersion fetches the latest
 * version and sets those flags, InstallerExists looks on disk for that version's installer, and
 * DownloadUpdate and InstallUpdate build on both. The installer path and the download cancellation
 * source are kept in fields shared across these calls.
 */
using Util;
using Util.Extensions;
using Util.Helpers;
using Util.Telemetry;
using Util.Telemetry.Events;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Hashing;
using System.Net.Mime;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.Json.Serialization;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;

namespace FullConvert.ViewModels;

public class WelcomeViewModel : NotifyingModel
{
    private readonly ApplicationViewModel _main;
    /// <summary>
    /// Installers are downloaded into this folder under FileHelper.AppDirTemp, and GetVersion
    /// deletes the whole folder when no newer builds are reported.
    /// </summary>
    private readonly string _installerDirectory = Path.Combine(FileHelper.AppDirTemp, StringResources.GetString(-1029275645));
    /// <summary>
    /// Set only when InstallerExists finds the file or a download returns a path; InstallUpdate
    /// launches whatever it holds.
    /// </summary>
    private string _installerPath;
    /// <summary>
    /// Replaced by each DownloadUpdate call and disposed in that call's finally block;
    /// CancelDownload reaches the running download through it.
    /// </summary>
    private CancellationTokenSource updateDownloadCancel;

    public WelcomeViewModel(ApplicationViewModel main)
    {
        _main = main;
        RecentProjects = new RecentsViewModel(OpenRecentAsync, _main.ProjectFileExtension);

        // When ConfigIvSaveResult is set, the update check starts without being awaited, so the
        // constructor returns before it finishes.
        if (_main.Settings.ConfigIvSaveResult)
        {
            CheckForUpdates().RunAndForget();
        }
    }

    public static bool IsTrial => AppState.IsRunning();
    public static bool CanConvert => AppState.IsSupportActive();

    public void NewConversionProject()
    {
        _main.NewConversionProject();
    }

    public void NewDataReplicationProject()
    {
        _main.NewDataReplicationProject();
    }

    public async Task OpenProjectAsync()
    {
        await OpenProjectFromContextAsync();
    }

    public async Task OpenProjectFromContextAsync()
    {
        OpenFileDialog dialog = new()
        {
            Filter = _main.ProjectFileFilter
        };

        if (dialog.ShowDialog().GetValueOrDefault())
        {
            string fileName = dialog.FileName;
            await OpenProjectFile(fileName);
        }
    }

    /// <summary>
    /// Progress text from the open operation is routed to the shared waiting indicator.
    /// </summary>
    public Task OpenProjectFile(string fileName)
    {
        return _main.OpenProjectAsync(fileName, desc => _main.Waiting.Message = desc);
    }

    #region Recents

    public RecentsViewModel RecentProjects { get; }

    public string FilterRecentProjectsText
    {
        get => RecentProjects.FilterText;
        set
        {
            // The equality check keeps an unchanged filter from re-filtering the list or raising a
            // redundant notification.
            if (String.Equals(FilterRecentProjectsText, value)) return;
            RecentProjects.FilterText = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.FilterRecentProjectsText);
        }
    }

    public async Task OpenRecentAsync(HistoryEntry item)
    {
        // Opens the entry by its Name, which is used here as the file path.
        ResultTuple status = await _main.OpenProjectAsync(item.Name, mess => _main.Waiting.Message = mess);
        // A recent entry that fails to open is dropped from the list, so a stale path is not
        // offered again.
        if (status.Failed)
        {
            RecentProjects.Remove(item);
        }
    }

    public async Task LoadFirstRecent()
    {
        // Does nothing unless the welcome screen is the current main content.
        if (_main.MainContent != this)
            return;

        if (RecentProjects.Items.Count > 0)
        {
            // Index 0 is the first item in RecentProjects' list order.
            await OpenProjectFile(RecentProjects.Items.Items[0].Name);
        }
    }

    #endregion

    #region Services

    public void Scheduler()
    {
        _main.ShowScheduler();
    }

    public void Settings()
    {
        _main.ShowSettings();
    }

    public void Account()
    {
        _main.ShowAccount();
    }

    public static void WebDocumentation()
    {
        UpdateHelper.OpenAppHomePage();
    }

    public static void WebTutorials()
    {
        UpdateHelper.OpenAppDocsPage();
    }

    public static void WebSupport()
    {
        UpdateHelper.OpenHomePage();
    }

    public static void BuyLicense()
    {
        UpdateHelper.OpenContactPage();
    }

    private bool _isCheckingForUpdates;

    public bool IsCheckingForUpdates
    {
        get => _isCheckingForUpdates;
        set
        {
            if (_isCheckingForUpdates == value) return;
            _isCheckingForUpdates = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.IsCheckingForUpdates);
        }
    }

    private bool _updateAvailable;

    public bool UpdateAvailable
    {
        get => _updateAvailable;
        set
        {
            if (_updateAvailable == value) return;
            _updateAvailable = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.UpdateAvailable);
        }
    }

    private bool _maintenanceExpired;

    public bool MaintenanceExpired
    {
        get => _maintenanceExpired;
        set
        {
            if (_maintenanceExpired == value) return;
            _maintenanceExpired = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.MaintenanceExpired);
        }
    }

    private string _updateInfo;

    public string UpdateInfo
    {
        get => _updateInfo;
        set
        {
            if (String.Equals(_updateInfo, value)) return;
            _updateInfo = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.UpdateInfo);
        }
    }

    private bool _canDownload;

    public bool CanDownload
    {
        get => _canDownload;
        set
        {
            if (_canDownload == value) return;
            _canDownload = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.CanDownload);
        }
    }

    private bool _canInstall;

    public bool CanInstall
    {
        get => _canInstall;
        set
        {
            if (_canInstall == value) return;
            _canInstall = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.CanInstall);
        }
    }

    private bool _isDownloading;

    public bool IsDownloading
    {
        get => _isDownloading;
        set
        {
            if (_isDownloading == value) return;
            _isDownloading = value;
            NotifyPropertyChanged(PropertyChangedArgsCache.IsDownloading);
        }
    }

    public async Task CheckForUpdates()
    {
        // The update check runs only when licensed and when no check or download is already in
        // progress.
        var licensed = AppState.IsLicensed();
        if (!licensed)
            return;
        if (IsCheckingForUpdates || IsDownloading)
            return;

        IsCheckingForUpdates = true;
        try
        {
            // InstallerExists first calls GetVersion, which sets UpdateAvailable. The automatic
            // download therefore depends on that fresh value, the installer being absent, and
            // ConfigIvSaveMismatches being set.
            var installerFound = await InstallerExists();
            if (!installerFound)
            {
                if (UpdateAvailable)
                {
                    if (_main.Settings.ConfigIvSaveMismatches)
                        await DownloadUpdate().ConfigureAwait(false);
                }
            }
        }
        finally
        {
            // Cleared in finally so that a failed fetch or download does not leave the flag set
            // and block later checks.
            IsCheckingForUpdates = false;
        }
    }


    async Task<UpdateHelper.VersionInfo> GetVersion()
    {
        try
        {
            var res = await UpdateHelper.FetchLatestVersionAsync();

            // A positive BuildsSince count means newer builds exist. For example, 3 is pluralized
            // with a resource word and then followed by a second resource string to form
            // UpdateInfo.
            if (res.BuildsSince > 0)
            {
                var packageText = Helper.Pluralize(res.BuildsSince, StringResources.GetString(-1029275192));
                UpdateInfo = string.Concat(packageText, StringResources.GetString(-1029275137));

                var maintenanceExpired = res.LatestDownloadableVersion == AppState.LicenseKey();
                MaintenanceExpired = maintenanceExpired;
                // UpdateAvailable is always the opposite of MaintenanceExpired whenever newer
                // builds exist.
                UpdateAvailable = !maintenanceExpired;
            }
            else
            {
                UpdateAvailable = false;
                MaintenanceExpired = false;
                UpdateInfo = null;
                // With no newer builds, any downloaded installers are obsolete and their folder is
                // removed.
                if (Directory.Exists(_installerDirectory))
                {
                    Directory.Delete(_installerDirectory, recursive: true);
                }
            }

            return res;
        }
        catch
        {
            // On any failure the update flags are reset so the UI shows nothing pending, and the
            // exception is rethrown to the caller.
            UpdateAvailable = false;
            IsDownloading = false;
            MaintenanceExpired = false;
            throw;
        }
    }

    private async Task<bool> InstallerExists(string latestVersion = null)
    {
        // When no version is passed, the latest version is fetched, which also refreshes all
        // update flags.
        if (latestVersion == null)
        {
            var current = await GetVersion();
            latestVersion = current.LatestDownloadableVersion;
        }

        // This name must match the exeName built in DownloadUpdate, or a finished download would
        // not be found.
        var installerName = StringResources.GetString(-1029275350) + AppState.ContactName() + latestVersion + StringResources.GetString(-1029275298);
        var installerPath = Path.Combine(_installerDirectory, installerName);
        // Always clears IsDownloading and leaves CanDownload and CanInstall as opposites, so the
        // UI offers exactly one of download or install.
        IsDownloading = false;
        if (File.Exists(installerPath))
        {
            _installerPath = installerPath;
            CanDownload = false;
            CanInstall = true;
            return true;
        }

        CanDownload = true;
        CanInstall = false;
        return false;
    }

    public async Task DownloadUpdate()
    {
        // A new cancellation source is made for each download.
        updateDownloadCancel = new CancellationTokenSource();

        // The download flags are set before the version fetch, and CanDownload is cleared, so the
        // download cannot be started again meanwhile.
        IsDownloading = true;
        CanDownload = false;
        // Progress reports overwrite UpdateInfo, so the earlier text is saved and restored in
        // finally.
        var oldUpdateInfo = UpdateInfo;
        var current = await GetVersion();
        var latestVersion = current.LatestDownloadableVersion;

        var exeName = StringResources.GetString(-1029275350) + AppState.ContactName() + latestVersion + StringResources.GetString(-1029275298);

        var downloadUrl = $"{StringResources.GetString(-1029273880)}{StringResources.GetString(-1029275309)}{AppState.ContactEmail()}{StringResources.GetString(-1029272348)}{AppState.ConnectionString()}";
        try
        {
            var installerPath = await WebHelper.DownloadFile(downloadUrl, exeName, _installerDirectory, updateDownloadCancel.Token, (read, total) =>
            {
                // When the total size is unknown (zero or less), only the bytes read are shown.
                // Otherwise read and total are each formatted with ByteUnitSizeCombined and joined
                // by a resource separator.
                UpdateInfo = total <= 0 ? Helper.ByteUnitSizeCombined(read) ?? string.Empty : Helper.ByteUnitSizeCombined(read) + StringResources.GetString(-1029272087) + Helper.ByteUnitSizeCombined(total);
            });
            _installerPath = installerPath;
        }
        catch (Exception ex)
        {
            TelemetrySvc.Send(new AppErrorEvent(ex));
            // The error message is shown without being awaited, and the exception is rethrown
            // after telemetry is sent.
            _main.Waiting.ShowMessageAsync(StringResources.GetString(-1029275271), null).RunAndForget();
            throw;
        }
        finally
        {
            UpdateInfo = oldUpdateInfo;
            // Passing latestVersion re-checks the disk without another fetch, resetting
            // IsDownloading and the CanDownload and CanInstall flags whether the download
            // succeeded, failed or was cancelled.
            await InstallerExists(latestVersion).ConfigureAwait(false);
            updateDownloadCancel?.Dispose();
        }
    }

    public async Task InstallUpdate()
    {
        // Checks the disk for the installer, which also fetches the latest version.
        var installerExists = await InstallerExists();
        if (installerExists)
        {
            try
            {
                // The application shuts down only after the installer process has started.
                Process.Start(_installerPath);
                Application.Current.Shutdown();
            }
            catch (Exception ex)
            {
                try
                {
                    Helper.DebugLog(ex, additionalInfo: StringResources.GetString(-1029275155));
                    // If the direct start throws, it is retried through the shell with a
                    // resource-named verb.
                    Process.Start(new ProcessStartInfo(_installerPath) { UseShellExecute = true, Verb = StringResources.GetString(-1029275623) });
                    Application.Current.Shutdown();
                }
                catch (Exception ex2)
                {
                    Helper.DebugLog(ex2, additionalInfo: StringResources.GetString(-1029275155));
                    // If both attempts fail, the app keeps running and reports through UpdateInfo,
                    // appending the first exception's message.
                    UpdateInfo = StringResources.GetString(-1029275635) + ex.Message;
                }
            }
        }
        else
        {
            // With no installer on disk this only downloads it, so the user must call
            // InstallUpdate again to launch it.
            await DownloadUpdate().ConfigureAwait(false);
        }
    }

    public void CancelDownload()
    {
        updateDownloadCancel?.Cancel();
        // Re-checks the disk without awaiting and with a fresh version fetch, so CanDownload and
        // CanInstall reflect what is actually on disk.
        InstallerExists().RunAndForget();
    }

    #endregion

    #region Licensing

    public void UpgradeLicense()
    {
        UpdateHelper.OpenVersionPage();
    }

    public void OpenChangeLog()
    {
        UpdateHelper.OpenAppReport();
    }

    #endregion
}
