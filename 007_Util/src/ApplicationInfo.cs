/*
 * Returns the informational version of whichever assembly called this getter, or a protected
 * fallback string when that attribute is missing.
 */
using System.Reflection;

namespace Util
{
    public static class ApplicationInfo
    {
        public static string CallingAssemblyInformationalVersion
        {
            get
            {
                return (Assembly.GetCallingAssembly().GetCustomAttribute<AssemblyInformationalVersionAttribute>()?.InformationalVersion) ?? ha.bkk(-1262935572);
            }
        }
    }
}
