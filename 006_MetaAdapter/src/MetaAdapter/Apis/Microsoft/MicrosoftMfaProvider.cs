/*
 * Supplies SQL Server connections with access tokens from an interactive sign-in, and only for the
 * interactive directory authentication method. Each request turns the resource into a scope and
 * reuses one cached public client application per authority for the whole process. The sign-in is
 * bounded by the connection timeout.
 */
using Microsoft.Data.SqlClient;
using Microsoft.Identity.Client;
using System.Collections.Concurrent;

namespace MetaAdapter.Apis.Microsoft;

public class MicrosoftMfaProvider : SqlAuthenticationProvider
{
    private static readonly ConcurrentDictionary<string, IPublicClientApplication> _appCache = [];

    internal static void ClearAppCache() => _appCache.Clear();

    public override bool IsSupported(SqlAuthenticationMethod authenticationMethod) =>
        authenticationMethod == SqlAuthenticationMethod.ActiveDirectoryInteractive;

    public override async Task<SqlAuthenticationToken> AcquireTokenAsync(
        SqlAuthenticationParameters parameters
    )
    {
        // The scope must end in "/.default", so a resource R becomes "R/.default", while a
        // resource already ending that way passes through unchanged.
        var scope = parameters.Resource.EndsWith("/.default", StringComparison.Ordinal)
            ? parameters.Resource
            : parameters.Resource + "/.default";

        var publicClientApplication = _appCache.GetOrAdd(
            parameters.Authority,
            authority => MicrosoftInteractiveAuth.CreateAppForAuthority(GuidStatic.AzureCliGuid, authority)
        );

        using var cts = new CancellationTokenSource();
        // A timeout of zero or less sets no cancellation, so the sign-in can wait with no time
        // limit.
        if (parameters.ConnectionTimeout > 0)
        {
            cts.CancelAfter(TimeSpan.FromSeconds(parameters.ConnectionTimeout));
        }

        var authResult = await MicrosoftInteractiveAuth
            .AcquireTokenAsync(publicClientApplication, [scope], parameters.UserId, claims: null, cts.Token)
            .ConfigureAwait(false);

        return new SqlAuthenticationToken(authResult.AccessToken, authResult.ExpiresOn);
    }
}
