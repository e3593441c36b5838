/*
 * Well-known application ids that the Microsoft sign-in uses: MicrosoftMfaProvider signs in to
 * SQL as the public client of the Azure command-line tools.
 */
namespace MetaAdapter.Apis.Microsoft;

internal static class GuidStatic
{
    /// <summary>The public client id of the Azure command-line interface.</summary>
    public const string AzureCliGuid = "04b07795-8ddb-461a-bbee-02f9e1bf7b46";
}
