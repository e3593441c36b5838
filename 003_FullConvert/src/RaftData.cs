/*
 * The online help service that EngineInfoLoader asks about a failed connection: its address and the names of
 * the values it is sent, written from the member names. The address of the maker's service is not in the
 * repository: API_URL is a setting, empty until set, and with it empty the request fails and EngineInfoLoader
 * returns its empty help (it swallows the failure, as it does any other).
 */
internal static class RaftData
{
    public static string API_URL { get; set; } = string.Empty;

    public const string SERVER_KEY_NAME_BITNESS = "bitness";

    public const string SIGNAL_NAME = "signal";

    public const string SERVER_KEY_NAME_ENGINE = "engine";

    public const string SERVER_KEY_NAME_TECH_INFO = "techInfo";
}

/// <summary>The process bitness values EngineInfoLoader sends.</summary>
internal static class TM
{
    public const string X64 = "x64";

    public const string X86 = "x86";
}
