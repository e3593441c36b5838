/// <summary>
/// Holds an application's identity and address, and builds hyphenated name-plus-assembly-version
/// strings, short or full.
/// </summary>
public sealed record AppInfo(string App, string Name, string Url)
{
    internal string GetNameWithShortVersion()
    {
        return Name + "-" + Util.Helper.AssemblyShortVersion;
    }

    internal string GetNameWithFullVersion()
    {
        return Name + "-" + Util.Helper.AssemblyFullVersion;
    }
}
