/*
 * Holds the values Proxy.ConfigureProxy reads: whether to use them, address, port, credentials,
 * local bypass, whether to clear the environment proxy variables and the address to probe. Text
 * setters turn empty or whitespace input into null, so a value that looks blank is always stored
 * as null.
 */
using Util.Extensions;
using Util.Proxy;

namespace Util.Proxy;



/// <summary>System proxy based on "UseProxy", proxy config, and environment variables (HTTP_PROXY, No_Proxy).</summary>
/// <example><code>
/// using Util.Proxy;
/// var settings = new ProxySettings();
/// Proxy.ConfigureProxy(settings);
/// </code></example>
public class ProxySettings
{
  private bool useSettings;

  private string address;

  private int? port;

  private string username;

  private string password;

  private bool bypassOnLocal;

  public const string TEST_URI_DEFAULT = "https://www.dravatec.example";

  private bool clearEnvironmentProxy = true;

  /// <summary>
  /// Starts with the same value as TEST_URI_DEFAULT; the setter accepts any text, and
  /// Proxy.GetTestUri falls back to its own default when it is empty or unparsable.
  /// </summary>
  private string testUri = "https://www.dravatec.example";

  public ProxySettings()
  {
  }

  public ProxySettings(string proxyUri)
  {
    if (!proxyUri.HasContent())
      return;
    Uri uri = new Uri(proxyUri);
    this.UseSettings = true;
    this.Address = $"{uri.Scheme}://{uri.Host}";
    // The scheme's default port, such as 80 for http, leaves Port null, so ConfigureProxy uses the
    // address without a port suffix.
    if (!uri.IsDefaultPort)
      this.Port = new int?(uri.Port);
    if (!uri.UserInfo.HasContent())
      return;
    string[] strArray = uri.UserInfo.SplitSimple(':');
    this.Username = strArray[0];
    // User info without a colon sets only the username.
    if (strArray.Length <= 1)
      return;
    this.Password = strArray[1];
  }

  /// <summary>Determines if the proxy settings are used. Default is false.</summary>
  public bool UseSettings
  {
    get
    {
      return this.useSettings;
    }
    set
    {
      this.useSettings = value;
    }
  }

  /// <summary>The proxy IP address or hostname.</summary>
  public string Address
  {
    get
    {
      return this.address;
    }
    set
    {
      this.address = value.HasContent() ? value : (string) null;
    }
  }

  /// <summary>The proxy port number.</summary>
  public int? Port
  {
    get
    {
      return this.port;
    }
    set
    {
      this.port = value;
    }
  }

  /// <summary>Username if the porxy requires authentication.</summary>
  public string Username
  {
    get
    {
      return this.username;
    }
    set
    {
      this.username = value.HasContent() ? value : (string) null;
    }
  }

  /// <summary>Password if the servor requires authentication.</summary>
  public string Password
  {
    get
    {
      return this.password;
    }
    set
    {
      this.password = value.HasContent() ? value : (string) null;
    }
  }

  /// <summary>Determines if the proxy is bypassed for local address. Default is false.</summary>
  public bool BypassOnLocal
  {
    get
    {
      return this.bypassOnLocal;
    }
    set
    {
      this.bypassOnLocal = value;
    }
  }

  /// <summary>Determines if the environment proxy HTTP_PROXY and No_Proxy is cleared. Default is true.</summary>
  public bool ClearEnvironmentProxy
  {
    get
    {
      return this.clearEnvironmentProxy;
    }
    set
    {
      this.clearEnvironmentProxy = value;
    }
  }

  /// <summary>
  /// TestUri used to tests the proxy configuration. 
  /// <para>Url must be configured like: <c><see cref="T:Util.Proxy.Proxy" />.<see cref="P:Util.Proxy.Proxy.Settings" />.TestUri = "https://proxytest.example/robots.txt"; </c></para>
  /// </summary>
  public string TestUri
  {
    get
    {
      return this.testUri;
    }
    set
    {
      this.testUri = value;
    }
  }
}
