/*
 * The text pieces that AzureConnInfo builds storage addresses from (through the
 * alias T): the path separator and the public Azure Data Lake and OneLake endpoint names.
 */
namespace Meta.Tokens;

public static class Punc
{
    public const string FSlash = "/";
}

public static class AzStrings
{
    public const string DfsCoreWindows = ".dfs.core.windows.net";
    public const string OneLakeDfsFabric = "https://onelake.dfs.fabric.microsoft.com";
    public const string OneLakeDfsFabricWorkspace = "https://onelake.dfs.fabric.microsoft.com";
}
