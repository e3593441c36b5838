/*
 * Prepares the desktop process in a fixed order: app flags, extra assembly lookup, code page
 * encodings, application folders, licensing services, then file logging and a start event. It ends
 * with a locale check whose Result goes back to the caller.
 */
using System;
using System.Globalization;
using System.IO;
using System.Runtime.Loader;
using System.Text;
using System.Runtime.Versioning;
using Util;
using Util.DesktopLicensing.Managers;
using Util.Extensions;
using Util.Helpers;
using Util.Telemetry;
using Util.Telemetry.Events;

public static class AppInitializer
{
    [SupportedOSPlatform("Windows")]
    public static Result Initialize(bool isConsole)
    {
        // https://stackoverflow.com/questions/2973601/copy-local-dlls

        Helper.IsConsole = isConsole;
        Helper.AppName = AppName.ReplicationEngine;

        // The Resolving event fires only when default probing fails, and
        // AssemblyResolver.ResolveAssembly then handles that lookup.
        AssemblyResolver.SetAdditionalDirectories(["Externals"]);
        AssemblyLoadContext.Default.Resolving += AssemblyResolver.ResolveAssembly;

        //needed for MySql UTF8MB4 encoding
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);

        //app-specific folders must be created before Serilog
        FileHelper.SetupApplicationFolders();
        // One AssemblyIdentity is passed to both the license manager and the user info service, so both see
        // the same app name and verify URL.
        var slm = new AssemblyIdentity(ResourceStrings.GetString(-1948804110), Helper.AppName.DisplayName(), ResourceStrings.GetString(-1948807005));
        LicenseGateway.Initialize(new LicenseManagerWindows(slm));
        LicenseGateway.Initialize(new FileLicenseCache(slm));

        TelemetrySvc.SinksAddLogger(Path.Combine(FileHelper.AppDir, ResourceStrings.GetString(-1948807046), "log.txt"));
        TelemetrySvc.Send(new AppStartEvent());

        return CarefulCheck();
    }


    /// <summary>
    /// Instant check
    /// </summary>
    /// <returns></returns>
    private static Result CarefulCheck()
    {
        // Fails when the current culture's native digit list does not have exactly ten entries, or
        // when reading it throws; both failures carry the same locale instruction text.
        var ret = Result.Successful;
        try
        {
            if (NumberFormatInfo.CurrentInfo.NativeDigits.Length != 10)
            {
                ret = Result.Failure("CURRENT COUNTRY CODE ERR.", "반드시 [지역 및 언어 설정]에서 [로캘]을 영어(미국) 혹은 영어(대영제국)로 설정 바랍니다.");
            }
        }
        catch (Exception e)
        {
            ret = Result.Failure(e, "반드시 [지역 및 언어 설정]에서 [로캘]을 영어(미국) 혹은 영어(대영제국)로 설정 바랍니다.");
        }

        return ret;
    }
}
