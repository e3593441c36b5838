/*
 * Prepares the process at start in a fixed order: global app settings, assembly resolution from
 * the Externals folder, legacy code-page encodings, application folders, licensing, then a
 * telemetry log sink and a start event. The returned result comes only from the regional-settings
 * check at the end.
 */
#nullable enable
using System;
using System.IO;
using System.Runtime.Loader;
using System.Text;
using Util;
using Util.DesktopLicensing.Managers;
using Util.Telemetry;
using Util.Telemetry.Events;
using Util.Extensions;
using Util.Helpers;

public static class AppBootstrap
{
    /// <summary>
    /// Initializes the application environment with the specified console mode setting.
    /// </summary>
    /// <param name="console">Indicates whether the application should run in console mode.</param>
    /// <returns>A <see cref="Result"/> indicating success or failure of the initialization.</returns>
    [System.Runtime.Versioning.SupportedOSPlatform("Windows")]
    public static Result Initialize(bool console)
    {
        Helper.IsConsole = console;
        Helper.AppName = AppName.FullConvert;

        AssemblyResolver.SetAdditionalDirectories(["Externals"]);

        // Hooked into the default load context, so assemblies that are not found normally are
        // resolved through AssemblyResolver, which uses the extra directory set just before.
        AssemblyLoadContext.Default.Resolving += AssemblyResolver.ResolveAssembly;
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
 
        // Must run before FileHelper.AppDir is used below to build the telemetry log path.
        FileHelper.SetupApplicationFolders();

        var identity = new AssemblyIdentity(ResourceStrings.GetString(-1948804110), Helper.AppName.DisplayName(), ResourceStrings.GetString(-1948807005));

        LicenseFacade.Initialize(new LicenseManagerWindows(identity));
        LicenseFacade.Initialize(new FileLicenseCache(identity));

        TelemetrySvc.SinksAddLogger(Path.Combine(FileHelper.AppDir, ResourceStrings.GetString(-1948807046), ResourceStrings.GetString(-1948807062)));

        TelemetrySvc.Send(new AppStartEvent());
        return CheckRegionalSettings();
    }

    private static Result CheckRegionalSettings()
    {
        var check = Result.Successful;
        try
        {
            // The current culture must supply exactly ten native digits; any other count, or an
            // exception while reading it, becomes a failed Result instead of being thrown.
            if (System.Globalization.NumberFormatInfo.CurrentInfo.NativeDigits.Length != 10)
            {
                check = Result.Failure(
                    "Regional Settings",
                    "A problem was found with the regional settings of this computer. This will lead to issues with numeric data!");
            }
        }
        catch (Exception exc)
        {
            check = Result.Failure(exc,
                "A problem was found with the regional settings of this computer. This will lead to issues with numeric data!");
        }
        return check;
    }
}
