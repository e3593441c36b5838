/*
 * Reads a cached activation response from a per-user registry key and then deletes that key, so
 * the value moves out of the registry after one successful fetch. Saving and deleting do nothing
 * here.
 */
using System.Runtime.Versioning;
using Microsoft.Win32;

namespace Util.DesktopLicensing.Managers;

[SupportedOSPlatform("windows")]
[Obsolete("Do not delete or everybody will have to reaply the license!!! Use the Local manager. Trying to minimize the Qbot problem.")]
internal class LicenseManagerWindows : LicenseCache
{
    public LicenseManagerWindows(AssemblyIdentity app ) : base(app)
    {
    }



    internal override string? CacheFetch()
    {
        string? result = null;

        try
        {
            string key = @"SOFTWARE\\Contoso Tools\\Activation - " + GetHost().GetCompany();
            var rk = Registry.CurrentUser.OpenSubKey(key);

            // if this registry key can't be read - we just continue and  determine that there is no cached info.
            if (rk != null)
            {
                result = rk.GetValue("Response")?.ToString();
                // Because the key is deleted right after the read, a later fetch returns null. If
                // the delete throws, the catch swallows the error and the response already read is
                // still returned.
                Registry.CurrentUser.DeleteSubKey(key);
            }
        }
        catch { }


        return result;
    }

    internal override void CacheDelete()
    {
    }

    internal override void CacheSave(LicenseInfo info)
    {
    }
}
