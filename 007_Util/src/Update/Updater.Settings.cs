/*
 * The other half of Updater: the address of the update server (a setting; nothing is asked until
 * the host or a test sets it) and the name of the program being updated.
 */
namespace Util.Update;

public static partial class Updater
{
    /// <summary>Base address of the update server's API ("http://host:port"), without a trailing slash.</summary>
    public static string? ApiAddress { get; set; }

    /// <summary>The program being updated.</summary>
    private static AppName AppName => Helper.AppName;
}
