/*
 * Adapts the interactive sign-in to Azure.Core's TokenCredential, so Azure SDK clients get their
 * tokens through MicrosoftInteractiveAuth. GetCredential shares one instance per client/tenant
 * pair, and each instance owns one MSAL app whose cache allows silent reuse. ClearCache, called
 * from SignOut, drops them all.
 */
using Azure.Core;
using Microsoft.Identity.Client;
using System.Collections.Concurrent;

namespace MetaAdapter.Apis.Microsoft;

public class MicrosoftInteractiveCredential : TokenCredential
{
    private readonly IPublicClientApplication _app; //Token caching is provided by MSAL

    private MicrosoftInteractiveCredential(string? clientId, string? tenantId)
    {
        _app = MicrosoftInteractiveAuth.CreateApp(clientId, tenantId);
    }

    private static readonly ConcurrentDictionary<(string? ClientId, string? TenantId), MicrosoftInteractiveCredential> _byClient = new(); //Cache the instance and tokens
    /// <summary>
    /// Null and empty ids are distinct keys even though both fall back to the same defaults.
    /// </summary>
    public static MicrosoftInteractiveCredential GetCredential(string? clientId = null, string? tenantId = null) => _byClient.GetOrAdd((clientId, tenantId), t => new MicrosoftInteractiveCredential(t.ClientId, t.TenantId));

    internal static void ClearCache() => _byClient.Clear(); //Drop MSAL apps (and their silent-refresh tokens) for all client/tenant combinations

    public override async ValueTask<AccessToken> GetTokenAsync(TokenRequestContext requestContext, CancellationToken cancellation)
    {
        var result = await MicrosoftInteractiveAuth.AcquireTokenAsync(_app, requestContext.Scopes, loginHint: null, claims: requestContext.Claims, cancellation); //Ignore the requestContext.ParentRequestId
        // AcquireTokenAsync returns a result or throws, so the null-forgiving operators hold.
        return new AccessToken(result!.AccessToken, result!.ExpiresOn);
    }

    /// <summary>
    /// Blocks the calling thread until the async path ends, including any interactive sign-in.
    /// </summary>
    public override AccessToken GetToken(TokenRequestContext requestContext, CancellationToken cancellation) => GetTokenAsync(requestContext, cancellation).AsTask().GetAwaiter().GetResult();
}
