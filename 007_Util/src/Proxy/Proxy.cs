/*
 * Applies proxy settings process-wide: it records the given ProxySettings, clears or restores the
 * HTTP_PROXY and No_Proxy environment variables, picks a proxy for HttpClient.DefaultProxy and
 * then probes a test address in the background. The environment values and the original default
 * proxy are captured once when the type is first used, so later calls can restore them even after
 * an earlier call cleared them.
 */
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using Util.Extensions;



namespace Util.Proxy;



/// <summary>System proxy based on "UseProxy", proxy config, and environment variables (HTTP_PROXY, No_Proxy).</summary>
/// <example><code>
/// using Util.Proxy;
/// var settings = new ProxySettings();
/// Proxy.ConfigureProxy(settings);
/// </code></example>
public static class Proxy
{
  private static readonly string httpProxy = Environment.GetEnvironmentVariable("HTTP_PROXY");

  private static readonly string noProxy = Environment.GetEnvironmentVariable("No_Proxy");

  private static readonly IWebProxy defaultProxy = HttpClient.DefaultProxy;

  private static readonly ICredentials defaultCredentials = Proxy.defaultProxy.Credentials;

  private static ProxySettings currentSettings = new ProxySettings();

  public static ProxySettings Settings => Proxy.currentSettings;

  private static void SetSettings(ProxySettings settings) => Proxy.currentSettings = settings;

  /// <summary>Configures the system proxy based on "UseProxy" option, proxy settings, and environment variables (HTTP_PROXY, No_Proxy).</summary>
  /// <param name="settings">Proxy settings; null uses the defaults.</param>
  public static void ConfigureProxy(ProxySettings settings)
  {
    try
    {
      // Settings are replaced first so GetTestUri and the branches below read the new values; if a
      // later step throws, the catch only logs and the new settings stay in place.
      Proxy.SetSettings(settings ?? new ProxySettings());
      Uri testUri = Proxy.GetTestUri();
      if (Proxy.Settings.ClearEnvironmentProxy)
      {
        if (Proxy.httpProxy.HasContent())
          Environment.SetEnvironmentVariable("HTTP_PROXY", (string) null);
        if (Proxy.noProxy.HasContent())
          Environment.SetEnvironmentVariable("No_Proxy", (string) null);
      }
      else
      {
        Environment.SetEnvironmentVariable("HTTP_PROXY", Proxy.httpProxy);
        Environment.SetEnvironmentVariable("No_Proxy", Proxy.noProxy);
      }
      Proxy.defaultProxy.Credentials = Proxy.defaultCredentials;
      if (Proxy.Settings.UseSettings)
      {
        string address = Proxy.Settings.Address;
        int? port = Proxy.Settings.Port;
        string username = Proxy.Settings.Username;
        string password = Proxy.Settings.Password;
        bool bypassOnLocal = Proxy.Settings.BypassOnLocal;
        IWebProxy webProxy;
        if (address.HasContent())
        {
          string str;
          if (!port.HasValue)
            str = address;
          else
            str = $"{address}:{port}";
          webProxy = (IWebProxy) new WebProxy(str, bypassOnLocal);
        }
        else if (Proxy.httpProxy.HasContent() && Proxy.noProxy.HasContent())
          webProxy = (IWebProxy) new WebProxy(Proxy.httpProxy, bypassOnLocal, Proxy.noProxy.Split(',', StringSplitOptions.RemoveEmptyEntries | StringSplitOptions.TrimEntries).Select(Regex.Escape).ToArray());
        else if (Proxy.httpProxy.HasContent())
          webProxy = (IWebProxy) new WebProxy(Proxy.httpProxy, bypassOnLocal);
        else
          webProxy = Proxy.defaultProxy;
        if (username.HasContent())
          webProxy.Credentials = (ICredentials) new NetworkCredential(username, password);
        HttpClient.DefaultProxy = webProxy;
      }
      else
        HttpClient.DefaultProxy = Proxy.defaultProxy;
      // The probe runs on the thread pool and is not awaited, so ConfigureProxy returns before any
      // request is made.
      Task.Run((Func<Task>) (() => Proxy.TestConnection(testUri))).RunAndForget();
    }
    catch (Exception ex)
    {
      Helper.LogConsole("Error ConfigureProxy(). ", ex.ToReport(false));
    }
  }

  /// <summary>Returns the test Uri if set and valid, or the default test Uri if not.</summary>
  private static Uri GetTestUri()
  {
    Uri uri = (Uri) null;
    // An empty TestUri leaves uri null and an unparsable one logs a message; both fall through to
    // the fixed default address.
    if (Proxy.Settings.TestUri.HasContent() && !Uri.TryCreate(Proxy.Settings.TestUri, UriKind.Absolute, out uri))
      Helper.LogConsole($"Invalid Uri: '{Proxy.Settings.TestUri}'. Url must be configured like: '{nameof (Proxy)}.{nameof (Proxy.Settings)}.{nameof (ProxySettings.TestUri)} = '{Proxy.Settings.TestUri}'");
    return uri ?? new Uri("https://www.dravatec.example");
  }

  private static async Task TestConnection(Uri test)
  {
    try
    {
      // Only exceptions, including the 15-second timeout, are logged; the response status is not
      // checked.
      await new HttpClient() { Timeout = TimeSpan.FromSeconds(15) }.GetAsync(test);
    }
    catch (Exception ex)
    {
      Helper.LogConsole("Error TestConnection(). ", ex.ToReport(false));
    }
  }
}
