/*
 * Holds the SSL settings of a PostgreSQL connection: a mode, paths to a CA certificate, a client
 * certificate and its key, and the key's password. Each property simply reads and writes its
 * private field, and each is serialized under an Ssl-prefixed JSON name. Override lets a loose
 * key/value pair set one of these properties after construction, matching the key
 * case-insensitively against several accepted spellings.
 */
using System.ComponentModel.DataAnnotations;
using System.Text.Json.Serialization;
using Util.Json;
using Util.Json.Attributes;
using Util.Interfaces;

namespace Meta.Databases.Postgres;

public class PostgresSsl : ISerializableFragment, IToReport
{
    private PostgresSslMode mode;
    private string? caCertificateFile;
    private string? certificateFile;
    private string? keyFile;
    private string? keyPassword;

    public PostgresSsl()
    {
        // New instances start in Prefer mode. Override also hands Prefer to ToEnum when it
        // converts a mode string.
        mode = PostgresSslMode.Prefer;
    }

    /// <summary>
    /// The JSON keys differ from the property names (Mode is written as SslModeType). Renaming a
    /// property here leaves stored JSON unchanged, but editing these attributes changes it.
    /// </summary>
    [JsonPropertyName("SslModeType")]
    [Display(Name = "SSL Mode", Description = "Controls whether SSL is required, disabled or preferred, depending on server support.")]
    public PostgresSslMode Mode
    {
        get => mode;
        set => mode = value;
    }
    [JsonPropertyName("SslCaCertificateFile")]
    [Display(Name = "CA Certificate", Description = "Location of the certificate authority certificate used to validate the server certificate.")]
    public string? CaCertificateFile
    {
        get => caCertificateFile;
        set => caCertificateFile = value;
    }
    [JsonPropertyName("SslCertificateFile")]
    [Display(Name = "SSL Certificate file", Description = "Location of the client certificate to be sent to the server.")]
    public string? CertificateFile
    {
        get => certificateFile;
        set => certificateFile = value;
    }
    [JsonPropertyName("SslKeyFile")]
    [Display(Name = "SSL Key file", Description = "Location of the client certificate key.")]
    public string? KeyFile
    {
        get => keyFile;
        set => keyFile = value;
    }
    [ToReport(false, false)]
    [JsonPropertyName("SslKeyPassword")]
    [Display(Name = "SSL Key password", Description = "Client certificate key file password.")]
    public string? KeyPassword
    {
        get => keyPassword;
        set => keyPassword = value;
    }

    public void Override(string key, string value)
    {
        // Lowercasing with the invariant culture makes the match case-insensitive, so SSLMode,
        // SslMode and sslmode all reach the first case, and the key must not be null. Unlisted
        // keys fall through with no change and no error. Values are stored exactly as given, with
        // no trimming or path check.
        switch (key.ToLowerInvariant())
        {
            case "sslmode":
            case "ssl mode":
                // The text is converted by ToEnum, with Prefer passed as the second argument.
                Mode = value.ToEnum(PostgresSslMode.Prefer);
                break;
            case "sslca":
            case "ssl ca":
            case "sslcacertificatefile":
            case "ssl ca certificate file":
                CaCertificateFile = value;
                break;
            case "sslcert":
            case "sslcertificate":
            case "sslcertificatefile":
            case "ssl certificate file":
                CertificateFile = value;
                break;
            case "sslkey":
            case "sslkeyfile":
            case "ssl key file":
                KeyFile = value;
                break;
            case "sslpassword":
            case "sslkeypassword":
            case "ssl password":
            case "ssl key password":
                KeyPassword = value;
                break;
        }
    }
}
