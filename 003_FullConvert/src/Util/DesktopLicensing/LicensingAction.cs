/*
 * Licensing action choice, visible only inside its own assembly; zero is Invalid.
 */
namespace Util.DesktopLicensing
{
    /// <summary>
    ///     Acts as a simple selection enum to pick a licensing action.
    /// </summary>
    internal enum LicensingAction
    {
        Invalid = 0,
        Activate = 1,
        Deactivate = 2,
        Info = 3
    }
}
