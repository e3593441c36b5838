/*
 * Static helpers for the WPF front end. They show file, folder, save and input dialogs, fetch
 * theme brushes, apply the theme and accent colour, and check database connections. A connection
 * test for a file database can first prompt the user to download two installer packages; each is
 * streamed to a temp file with live progress and then run. A single BusyIndicator is passed
 * through the test, download and install steps. Each of those steps calls Done on it when it
 * finishes.
 */
using System;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Media;
using Azure.Storage.Files.DataLake;
using FullConvert.ViewModels;
using FullConvert.Views;
using Meta;
using Meta.Interfaces;
using Microsoft.Win32;
using Util;
using Util.Extensions;
using Util.Helpers;
using Helper = Util.Helper;

public static class AppHelpers
{
    /// <summary>
    /// Shows an open-file dialog seeded with the current value and writes the chosen path back
    /// through the ref parameter only when the user confirms. Because CheckFileExists is false, a
    /// name that does not exist yet is accepted.
    /// </summary>
    public static bool OpenFile(ref string value,string filter)
    {
        var dialog = new OpenFileDialog() {FileName = value, Filter = filter, CheckFileExists = false};

        if ( dialog.ShowDialog().GetValueOrDefault() )
        {
            value = dialog.FileName;
                
            return true;
        }

        return false;
    }
    
    /// <summary>
    /// Same confirm-then-assign pattern as OpenFile, but with multiple selection; on cancel the
    /// caller's array is left untouched.
    /// </summary>
    public static bool OpenFiles(ref string[] value,string filter)
    {
        var dialog = new OpenFileDialog() { Filter = filter, CheckFileExists = false,Multiselect = true};

        if ( dialog.ShowDialog().GetValueOrDefault() )
        {
            value = dialog.FileNames;
                
            return true;
        }

        return false;
    }

    public static bool SaveFile(ref string value,string filter)
    {
        var dialog = new SaveFileDialog() { Filter = filter };
        // A non-empty value is split into directory and file name, so the dialog opens in that
        // folder with the name pre-filled. An empty value leaves the dialog at its defaults.
        if ( value.HasContent() )
        {
            dialog.FileName         = Path.GetFileName(value);
            dialog.InitialDirectory = Path.GetDirectoryName(value);
        }

        if ( dialog.ShowDialog().GetValueOrDefault() )
        {
            value = dialog.FileName;
                
            return true;
        }

        return false;
    }
    
    /// <summary>
    /// The explicit cast throws if the "CA" resource exists but is some other brush type.
    /// </summary>
    public static SolidColorBrush GetPrimaryBrush() => (SolidColorBrush)Application.Current.Resources["CA"];
    
    public static SolidColorBrush GetSecondaryBrush() => (SolidColorBrush)Application.Current.Resources["CB"];

    public static void ShowMessage(string message)
    {
        MessageBox.Show(message, "Error");
    }
    
    /// <summary>
    /// Uses a fresh view model that serves as both the dialog's Model and its DataContext, so
    /// bindings edit the same object that is read back afterwards. The value is returned only on
    /// OK.
    /// </summary>
    public static bool ShowInputBox(string title, string description, ref string value)
    {
        var dialog = new InputBoxView();
            
        var model = dialog.Model = new InputBoxViewModel();
        dialog.DataContext = model;
        model.Title = title;
        model.Description = description;
        model.Value = value;

        if ( dialog.ShowDialog().GetValueOrDefault() )
        {
            value   = model.Value;
            
            return true;
        }

        return false;
    }

    public static bool OpenFolder(ref string folderPath)
    {
        // The current path seeds the starting folder and is replaced only when a folder is
        // confirmed.
        var dialog = new OpenFolderDialog { InitialDirectory = folderPath };
        
        if ( dialog.ShowDialog().GetValueOrDefault() )
        {
            folderPath = dialog.FolderName;
            
            return true;
        }

        return false;
    }
    /// <summary>
    /// Maps false to Collapsed rather than Hidden, so the element also gives up its layout space.
    /// </summary>
    public static Visibility ToVisibility(this bool state) => state ? Visibility.Visible : Visibility.Collapsed;
    
    /// <summary>
    /// The theme name is "ExpressionDark" with ConfigPathOrig appended. ConfigPathMod picks the
    /// accent, and any unmatched value, including null, falls back to Blue.
    /// </summary>
    public static void ApplyTheme(AppSettingsStore color)
    {
        ActiproSoftware.Windows.Themes.ThemeManager.CurrentTheme = $"ExpressionDark{color.ConfigPathOrig}";
    
        switch ( color.ConfigPathMod )
        {
            case "Blue" : AccentThemer.ApplyAccentTheme(AccentThemer.AccentType.Blue);   break;
            case "Green" : AccentThemer.ApplyAccentTheme(AccentThemer.AccentType.Green);  break;
            case "Orange" : AccentThemer.ApplyAccentTheme(AccentThemer.AccentType.Orange); break;
            case "Purple" : AccentThemer.ApplyAccentTheme(AccentThemer.AccentType.Purple); break;
            default : AccentThemer.ApplyAccentTheme(AccentThemer.AccentType.Blue);   break;
        }
        
    }
    
    public static async Task<ResultTuple> TestConnectionAsync(ConnInfo connInfo, BusyIndicator progress)
    {
        // A null connInfo yields a null path, and File.Exists returns false for it. So a missing
        // object or a missing file both fail here, before the progress indicator is touched.
        if ( !File.Exists(connInfo?.Database) )
        {
            return ResultTuple.Failure(StringResources.GetString(-1029288043), StringResources.GetString(-1029288015));
        }

        ResultTuple result;

        try
        {
            // Thanks to short-circuiting, the prompt appears only when the OLE DB provider check
            // reports it missing. Both downloads share one cancellation token, so cancelling skips
            // the second download as well.
            if ( !MetaAdapter.Dbs.Access.AccessConn.IsMicrosoftAccessOleDbProviderInstalled
              && await progress.PromptAsync(StringResources.GetString(-1029287970)) )
            {
                CancellationToken cancellationToken = progress.StartCancelable(StringResources.GetString(-1029288358), WaitingScreenMode.Donut);

                await DownloadFileAsync(StringResources.GetString(-1029288383), cancellationToken, progress);
                await DownloadFileAsync(StringResources.GetString(-1029288339), cancellationToken, progress);
            }

            progress.Start(StringResources.GetString(-1029288290));

            IDatabase database = MetaAdapter.Creator.NewDatabase(connInfo);

            result = await database.TryConnectAsync();

            // Runs only after TryConnectAsync returns; if it throws, the catch turns the exception
            // into a failure result instead.
            database.Disconnect();
        }
        catch ( Exception e )
        {
            result = ResultTuple.Failure(e, StringResources.GetString(-1029288015));
        }
        finally
        {
            // Done runs on success, failure and exception alike, so the busy screen never stays
            // up.
            progress.Done();
        }

        return result;
    }
    
    public static ResultTuple ValidateConnection(ConnInfo connInfo, bool isSource)
    {
        if ( connInfo == null )
        {
            return ResultTuple.FromMessage(StringResources.GetString(-1029288228));
        }

        string? errorPhase = null;

        // errorPhase starts as null, and C# string concatenation treats null as empty. A type
        // found in both the file and folder engine sets with an empty Database gets both messages
        // joined.
        if ( EngineTypeExtensions.FileEngines.Contains(connInfo.Type) && string.IsNullOrWhiteSpace(connInfo.Database) )
        {
            errorPhase += StringResources.GetString(-1029288253);
        }

        if ( EngineTypeExtensions.FolderEngines.Contains(connInfo.Type) && connInfo.Database.IsNullOrWhiteSpace() )
        {
            errorPhase += StringResources.GetString(-1029289704);
        }

        if ( errorPhase.HasContent() )
        {
            return ResultTuple.FromMessage(errorPhase);
        }

        IDatabase? database = MetaAdapter.Creator.NewDatabase(connInfo);

        if ( database != null )
        {
            ConnectionSide condition = isSource ? ConnectionSide.Source : ConnectionSide.Target;

            // The side flag lets the engine apply separate parameter rules for the source and the
            // target of a conversion.
            return (ResultTuple)database.ValidateParameters(condition);
        }

        return ResultTuple.Failure($"The database engine {connInfo.Type.DisplayName()} is not supported." ,"CVE1689506501");
    }

    internal static async Task DownloadFileAsync(string sourceUrl, CancellationToken cancellationToken, BusyIndicator progress)
    {
        if ( cancellationToken.IsCancellationRequested )
        {
            return;
        }
            
        Helper.DebugLog("Starting download to local machine, if it already exist on the temp folder,it will be overriden");

        progress.StepTo(0, 100);
            
        string bits        = Helper.IsX64 ? "Contoso.x64.msi" : "Contoso.x86.msi";
        string downloadUrl = $"{StringResources.GetString(-1029288912)}{sourceUrl}/{bits}{StringResources.GetString(-1029275298)}";

        string localPath = FileHelper.GetTempFileName();

        // The file stream is disposed before the installer runs, so the downloaded file is fully
        // flushed and closed by then.
        await using ( Stream fs = new FileStream(localPath, FileMode.Create, FileAccess.Write) )
        {
            var client = new DataLakeFileClient(new Uri(downloadUrl));

            // The download starts before the size query is awaited, so fetching properties
            // overlaps the transfer instead of delaying it.
            Task<Azure.Response> download = client.ReadToAsync(fs,null, cancellationToken);

            // Integer division truncates to whole megabytes: 52,428,800 bytes gives 50, and a 1.5
            // MB file shows as 1.
            int totalWhat = (int)( await client.GetPropertiesAsync() ).Value.ContentLength / 1024 / 1024;

            progress.OfTotalWhat = $"of {totalWhat} MB"; 

            // Polls every 200 ms, reporting how many whole megabytes have reached the stream so
            // far, until the transfer finishes or is cancelled.
            while ( !download.IsCompleted && !cancellationToken.IsCancellationRequested )
            {
                int current = (int)fs.Length / 1024 / 1024;
                
                progress.StepTo(current,totalWhat);
                
                await Task.Delay(200);
            }

            try
            {
                // Awaiting here rethrows any download failure. Only a cancellation the caller
                // actually requested is swallowed.
                await download;
            }
            catch ( OperationCanceledException ) when ( cancellationToken.IsCancellationRequested )
            {
            }
        }

        progress.Done();

        // The installer runs only for a download that was not cancelled.
        if ( !cancellationToken.IsCancellationRequested )
        {
            await ConvertFileAsync(localPath,progress);
        }
            
        Helper.DebugLog(cancellationToken.IsCancellationRequested ? "Download operation has been cancelled" : "Finished downloading the update");
    }

    internal static async Task ConvertFileAsync(string filePath,BusyIndicator progress)
    {
        Helper.DebugLog("Starting msi installer to update Contoso");

        string msiPath = FileHelper.ReplaceExtension(filePath, ".msi");

        progress.Start("Trying to update");

        // Runs the file through the command shell with arguments from a string resource. The
        // outcome is logged as JSON rather than returned, so callers cannot tell whether it
        // succeeded.
        var result = await FileHelper.TryRunInCmd(msiPath, StringResources.GetString(-1029288159));

        progress.Done();

        Helper.DebugLog("Finished with result:" + result.ToJson());
    }
}
