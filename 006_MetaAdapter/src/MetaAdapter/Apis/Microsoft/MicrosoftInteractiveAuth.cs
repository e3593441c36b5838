/*
 * Gets Microsoft identity tokens through MSAL public client apps, trying each app's token cache
 * first and falling back to an interactive sign-in. AcquireTokenAsync is the entry point. It tries
 * silently without a lock, then takes a process-wide one-slot semaphore, retries silently and only
 * then signs in interactively, so concurrent callers wait for one sign-in and reuse its cached
 * token. Every success adds its username to a shared case-insensitive set that ActiveAccounts and
 * HasActiveSignIns read and SignOut clears. The interactive step either hands the sign-in uri to
 * the host's SignInPrompt hook or lets MSAL launch the browser.
 */
using Azure.Core;
using Microsoft.Identity.Client;
using System.Collections.Concurrent;
using Util;

namespace MetaAdapter.Apis.Microsoft;

public static class MicrosoftInteractiveAuth
{
    /// <summary>
    /// Used by CreateAppForAuthority whenever the caller passes a null or empty client id.
    /// </summary>
    public const string DEFAULT_CLIENT_ID = "04b07795-8ddb-461a-bbee-02f9e1bf7b46";

    /// <summary>
    /// Optional host hook for presenting the interactive sign-in UI. When unset, MSAL's default
    /// browser launch is used. The hook receives the sign-in uri and the interactive sign-in's
    /// cancellation source (linked from the caller's token); the returned disposable is disposed
    /// once the interactive sign-in ends, pass or fail.
    /// </summary>
    public static Func<Uri, CancellationTokenSource, IDisposable>? SignInPrompt { get; set; }

    /// <summary>
    /// Account usernames that have successfully signed in.
    /// </summary>
    public static IReadOnlyCollection<string> ActiveAccounts => new ReadOnlyArrayWrapper<string>(_signedIn.Keys.ToArray());

    /// <summary>True if any sign-in has succeeded.</summary>
    public static bool HasActiveSignIns => !_signedIn.IsEmpty;

    /// <summary>Forget cached credentials and apps, and the tracked accounts.</summary>
    public static void SignOut()
    {
        // Dropping the credential instances discards their MSAL apps and the tokens those apps
        // cached, so later requests start from fresh apps.
        MicrosoftInteractiveCredential.ClearCache();
        MicrosoftMfaProvider.ClearAppCache();
        _signedIn.Clear();
        _=Helper.DebugLog("Cached accounts cleared.");
    }

    /// <summary>
    /// One slot for every app and scope, so at most one interactive sign-in runs at a time in the
    /// process.
    /// </summary>
    private static readonly SemaphoreSlim _oneTimeInteractiveSignIn = new SemaphoreSlim(1, 1); //To throttle repeated requests to the same sql connection credential, because there would be nothing to silently fetch from cache yet.
    /// <summary>
    /// Used as a concurrent set of usernames compared ignoring case; the byte value carries
    /// nothing.
    /// </summary>
    private static readonly ConcurrentDictionary<string, byte> _signedIn = new ConcurrentDictionary<string, byte>(StringComparer.OrdinalIgnoreCase);

    public static void RegisterSqlProvider() //Register MSAL Interactive Auth as the provider for Microsoft MFA
            => global::Microsoft.Data.SqlClient.SqlAuthenticationProvider.SetProvider(global::Microsoft.Data.SqlClient.SqlAuthenticationMethod.ActiveDirectoryInteractive, new MicrosoftMfaProvider());

    public static IPublicClientApplication CreateApp(string? clientId, string? tenantId)
    {
        // A null or empty tenant gives ".../common"; tenant "abc" gives ".../abc".
        var authority = "https://login.microsoftonline.com/" + (string.IsNullOrEmpty(tenantId) ? "common" : tenantId);
        return CreateAppForAuthority(clientId, authority);
    }

    /// <summary>Like CreateApp, but takes the authority URL verbatim.</summary>
    public static IPublicClientApplication CreateAppForAuthority(string? clientId, string authority)
    {
        // The true passed to WithAuthority turns on authority validation.
        return PublicClientApplicationBuilder.Create(string.IsNullOrEmpty(clientId) ? DEFAULT_CLIENT_ID : clientId)
                                             .WithAuthority(authority, true)
                                             .WithRedirectUri("http://localhost:0/") //<- Force AAD dynamic port assignment
                                             .Build();
    }

    /// <summary>
    /// On success the result is never null. Interactive failures are rethrown to the caller, and
    /// cancellation while waiting for the semaphore throws OperationCanceledException.
    /// </summary>
    public static async Task<AuthenticationResult?> AcquireTokenAsync(IPublicClientApplication app, string[] scopes, string? loginHint, string? claims, CancellationToken cancellation)
    {
        var result = await GetTokenSilentlyAsync(app, scopes, loginHint, claims, cancellation); //by default use the cached tokens if available

        if (result is not null)
            return RecordSignIn(result);

        _=Helper.DebugLog("Authenticating " + string.Join(' ', scopes) + " ...");

        // Callers that missed the cache queue here. The first one signs in interactively, and the
        // ones after it then find that token on the silent retry below.
        await _oneTimeInteractiveSignIn.WaitAsync(cancellation);
        try
        {
            result = await GetTokenSilentlyAsync(app, scopes, loginHint, claims, cancellation); //retry after locking, cache may have been populated

            if (result is null)
                result = await AcquireTokenInteractiveAsync(app, scopes, loginHint, claims, cancellation); //open browser to ask for consent or MFA

            return RecordSignIn(result);
        }
        finally
        {
            _oneTimeInteractiveSignIn.Release();
        }
    }

    /// <summary>
    /// Results without a username are returned but not tracked. Repeat sign-ins of the same name
    /// overwrite one entry.
    /// </summary>
    private static AuthenticationResult RecordSignIn(AuthenticationResult result)
    {
        var username = result.Account?.Username;
        if (!string.IsNullOrEmpty(username)) _signedIn[username] = 0;
        return result;
    }

    private static async Task<AuthenticationResult?> GetTokenSilentlyAsync(IPublicClientApplication app, string[] scopes, string? loginHint, string? claims, CancellationToken cancellation) //Cached token, or RefreshToken
    {
        var accounts = await app.GetAccountsAsync();
        // With no hint the first cached account is used; with a hint only a case-insensitive
        // username match counts. No account means null, which sends the caller to interactive
        // sign-in.
        var account = string.IsNullOrEmpty(loginHint) ? accounts.FirstOrDefault() : accounts.FirstOrDefault(a => string.Equals(a.Username, loginHint, StringComparison.OrdinalIgnoreCase));
        if (account == null)
            return null;

        try
        {
            var builder = app.AcquireTokenSilent(scopes, account);
            if (!string.IsNullOrEmpty(claims))
                builder = builder.WithClaims(claims);

            return await builder.ExecuteAsync(cancellation);
        }
        catch (MsalUiRequiredException)
        {
            // The cached account cannot get a token without the user, so null routes the caller to
            // the interactive path; any other exception propagates.
            return null;
        }
    }

    private static async Task<AuthenticationResult> AcquireTokenInteractiveAsync(IPublicClientApplication app, string[] scopes, string? loginHint, string? claims, CancellationToken cancellation)
    {
        // A linked source lets the SignInPrompt hook cancel the sign-in itself, while the caller's
        // token can still cancel it too.
        using(var linkedCts = CancellationTokenSource.CreateLinkedTokenSource(cancellation))
        {
            var options = new SystemWebViewOptions
            {
                HtmlMessageSuccess = "<!DOCTYPE html><html><head><title>SuirenBot Interactive Sign-In</title></head><body>Success! Thank your for signing in. You may now close this window.</body></html>"
            };

            IDisposable? openedUi = null;
            var prompt = SignInPrompt;
            if (prompt is not null)
            {
                // MSAL calls this instead of launching the browser. It keeps the hook's disposable
                // for the finally block and completes at once, so MSAL goes on waiting for the
                // redirect.
                options.OpenBrowserAsync = uri =>
                {
                    _=Helper.DebugLog("Interactive sign-in: handing off to SignInPrompt");
                    openedUi = prompt(uri, linkedCts);
                    return Task.CompletedTask;
                };
            }
            else
            {
                _=Helper.DebugLog("Interactive sign-in: SignInPrompt is unset, falling back to MSAL's default browser launch (works only on desktop; AliumMobile assigns this hook at startup for iOS/Android).");
            }

            try
            {
                var builder = app.AcquireTokenInteractive(scopes).WithSystemWebViewOptions(options);
                if(!string.IsNullOrEmpty(loginHint))
                    builder = builder.WithLoginHint(loginHint);
                if(!string.IsNullOrEmpty(claims))
                    builder = builder.WithClaims(claims);

                var result = await builder.ExecuteAsync(linkedCts.Token);
                _=Helper.DebugLog("Interactive sign-in complete, user: " + result.Account?.Username + ", scopes: ");
                return result;
            }
            catch (Exception ex)
            {
                _=Helper.DebugLog("Interactive sign-in error: " + ex.Message);
                throw;
            }
            finally
            {
                // Stays null when no hook is set or MSAL never asked to open the browser, so then
                // nothing is disposed.
                openedUi?.Dispose();
            }
        }
    }
}
