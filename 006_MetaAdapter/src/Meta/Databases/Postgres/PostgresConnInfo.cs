/*
 * Holds the connection profile for a PostgreSQL-compatible server: address, credentials, SSL,
 * client encoding and date-handling flags. A profile starts from PostgreSQL defaults, and the
 * engine constructor adjusts port and credentials for engines that use other defaults.
 * FromConnInfo copies a generic ConnInfo only into a profile that has no password yet. Override
 * applies single key/value pairs and forwards every pair to the SSL settings as well. Charset is
 * held to the static encoding list, and CharsetForConnection turns the UTF-8 default into null.
 * GetDatabaseHash uses HashCode.Combine, whose seed differs per process, so its value is only
 * comparable within one run.
 */
#nullable enable
using System.Collections.Frozen;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Diagnostics;
using System.Text.Json.Serialization;

using Meta;
using Util.Extensions;
using Util.Interfaces;
using Util.Json;
using Util.Json.Attributes;

namespace Meta.Databases.Postgres;

/// <summary>
/// PostgreSQL connection settings.
/// </summary>
[DebuggerDisplay( "{DebuggerDisplay(),nq}" )]
public record PostgresConnInfo : ISerializableFragment, IToReport
{
    /// <summary>
    /// Backs the public Charsets list and the validation set below; the first entry is
    /// Constants.Utf8, which is also the fallback for Charset.
    /// </summary>
    private static readonly string[] charsetValues =
    [
        Constants.Utf8,
        StringResolver.GetString( 1332336252 ),
        StringResolver.GetString( 1332336247 ),
        StringResolver.GetString( 1332336132 ),
        StringResolver.GetString( 1332336153 ),
        StringResolver.GetString( 1332336164 ),
        StringResolver.GetString( 1332336185 ),
        StringResolver.GetString( 1332336334 ),
        StringResolver.GetString( 1332336348 ),
        StringResolver.GetString( 1332336342 ),
        StringResolver.GetString( 1332336359 ),
        StringResolver.GetString( 1332336368 ),
        StringResolver.GetString( 1332336257 ),
        StringResolver.GetString( 1332336274 ),
        StringResolver.GetString( 1332334769 ),
        StringResolver.GetString( 1332336294 ),
        StringResolver.GetString( 1332336314 ),
        StringResolver.GetString( 1332336463 ),
        StringResolver.GetString( 1332336476 ),
        StringResolver.GetString( 1332336465 ),
        StringResolver.GetString( 1332336486 ),
        StringResolver.GetString( 1332336507 ),
        StringResolver.GetString( 1332336392 ),
        StringResolver.GetString( 1332336413 ),
        StringResolver.GetString( 1332336402 ),
        StringResolver.GetString( 1332336423 ),
        StringResolver.GetString( 1332336437 ),
        StringResolver.GetString( 1332336577 ),
        StringResolver.GetString( 1332336596 ),
        StringResolver.GetString( 1332336609 ),
        StringResolver.GetString( 1332336625 ),
        StringResolver.GetString( 1332333675 ),
        StringResolver.GetString( 1332336523 ),
        StringResolver.GetString( 1332336536 ),
        StringResolver.GetString( 1332334640 ),
        StringResolver.GetString( 1332334790 ),
        StringResolver.GetString( 1332334804 ),
        StringResolver.GetString( 1332334826 ),
        StringResolver.GetString( 1332334840 ),
        StringResolver.GetString( 1332334734 ),
        StringResolver.GetString( 1332334748 ),
        StringResolver.GetString( 1332334738 ),
        StringResolver.GetString( 1332336557 )
    ];

    /// <summary>
    /// Static initializers run in textual order, so charsetValues is already filled when Charsets
    /// is read here. If this field were moved above it, ToFrozenSet would receive null and type
    /// initialization would fail. The frozen set gives fast, case-sensitive lookups for the Charset
    /// setter.
    /// </summary>
    private static readonly FrozenSet<string> validCharsets = Charsets.ToFrozenSet();

    /// <summary>
    /// Creates a default PostgreSQL connection profile.
    /// </summary>
    public PostgresConnInfo()
    {
    }

    /// <summary>
    /// Creates a PostgreSQL connection profile for a specific engine type.
    /// </summary>
    public PostgresConnInfo( EngineType engine ) : this()
    {
        // Property initializers have already set the PostgreSQL defaults, so SetEngine only
        // overwrites what differs for the given engine.
        SetEngine(engine);
    }

    //  Public Properties  ---------------------------------------------------

    /// <summary>
    /// Gets or sets the PostgreSQL server host name or address.
    /// </summary>
    [JsonPropertyName("Server")]
    [DisplayName("Server")]
    [Description("The hostname or IP address of the PostgreSQL server to connect to.")]
    public string Server { get; set; } = "localhost";

    /// <summary>
    /// Gets or sets the PostgreSQL server port.
    /// </summary>
    [JsonPropertyName("Port")]
    [DisplayName("Port")]
    [Description("The TCP port of the PostgreSQL server.")]
    public int Port { get; set; } = 5432;

    /// <summary>
    /// Gets or sets the PostgreSQL database name.
    /// </summary>
    [JsonPropertyName("Database")]
    [DisplayName("Database")]
    [Description("The PostgreSQL database to connect to.")]
    public string? Database { get; set; }

    /// <summary>
    /// Gets or sets the PostgreSQL username.
    /// </summary>
    [JsonPropertyName("Username")]
    [DisplayName("Username")]
    [Description("The username to connect with.")]
    public string? Username { get; set; } = "postgres";

    /// <summary>
    /// Gets or sets the PostgreSQL password.
    /// </summary>
    [ToReport(false)]
    [JsonPropertyName("Password")]
    [DisplayName("Password")]
    [Description("The password to connect with.")]
    public string? Password { get; set; }

    /// <summary>
    /// Gets or sets whether views should be included in metadata operations.
    /// </summary>
    [JsonPropertyName("IncludeViews")]
    [Display( Name = "IncludeViews", Description = "Process views as they are tables." )]
    public bool IncludeViews { get; set; }

    /// <summary>
    /// Gets or sets the SSL settings.
    /// </summary>
    [JsonPropertyName("Ssl")]
    [DisplayName("SSL")]
    [Description("SSL security settings.")]
    public PostgresSsl Ssl { get; set; } = new();

    private void SetEngine(EngineType engine)
    {
        // Engines not listed keep port 5432 and user postgres. For example, CockroachDB gets port
        // 26257 and user root with no password, while Greenplum keeps port 5432 but gets gpadmin
        // as both user and password.
        switch (engine)
        {
        case EngineType.CockroachDB:
            Port = 26257;
            Username = "root";
            break;
        case EngineType.Greenplum:
            Username = "gpadmin";
            Password = "gpadmin";
            break;
        }
    }

    /// <summary>
    /// Gets the supported client encodings.
    /// </summary>
    [ToReport(false)]
    public static string[] Charsets
        => charsetValues;

    /// <summary>
    /// Gets or sets the client encoding used for character strings.
    /// </summary>
    [JsonPropertyName("Charset")]
    [DisplayName("Client encoding")]
    [Description("Sets the client_encoding parameter.")]
    public string? Charset
    {
        get; 
        // Any null or unlisted value, including a listed name in different letter case, silently
        // becomes UTF-8 instead of throwing. Charset is therefore never null after a set, and JSON
        // naming an unknown encoding loads as UTF-8.
        set => field = value is not null && validCharsets.Contains(value)
            ? value
            : Constants.Utf8;
    } = Constants.Utf8;

    /// <summary>
    /// Returns the client encoding if it is not UTF-8.
    /// </summary>
    public string? CharsetForConnection
        => Charset.EqualsSimple(Constants.Utf8)
        ? null
        : Charset;

    /// <summary>
    /// When true, converts DateTime.MinValue and DateTime.MaxValue to infinity values.
    /// Requires restart.
    /// </summary>
    [JsonPropertyName("DateTimeInfinityConversions")]
    [Display( Name = "DateTime infinity conversions",
                Description = "Convert min/max datetime to infinity values. Restart required." )]
    public bool DateTimeInfinityConversions { get; set; } = true;

    /// <summary>
    /// When false read value as UTC value, when true read value as local time.
    /// Requires restart.
    /// </summary>
    [JsonPropertyName("LegacyTimestampBehavior")]
    [Display( Name = "Legacy timestamp behavior",
                Description = "When false read value as UTC value, when true read as local time. Restart required." )]
    public bool LegacyTimestampBehavior { get; set; } = false;

    //  Public methods  -------------------------------------------------------

    /// <inheritdoc />
    public void FromConnInfo( ConnInfo info )
    {
        // The copy is skipped for non-Postgres engine types, for a ConnInfo whose port is 0, and
        // whenever this profile already has a password. In each of those cases every current value
        // is kept.
        if ( !info.Type
                  .IsPostgresEngine() || info.Port == 0 || Password.HasContent() )
            return;

        Server = info.Server;
        Port = info.Port;
        Database = info.Database;
        Username = info.Username;
        Password = info.Password;
        // Only the encrypted flag is carried over for the SSL mode: it selects Required or
        // Optional and replaces whatever mode was set before.
        Ssl.Mode = info.Encrypted
            ? PostgresSslMode.Required
            : PostgresSslMode.Optional;

        Ssl.CertificateFile = info.SslCertificate;
        Ssl.KeyFile = info.SslKey;
        Ssl.KeyPassword = info.SslCertificatePassword;

        // The encoding is copied only when it has content and appears in Charsets; otherwise the
        // current Charset stays. Array Contains is case-sensitive, matching the setter's own
        // check.
        if ( info.Charset.HasContent() && Charsets.Contains( info.Charset ) )
            Charset = info.Charset;
    }

    /// <summary>
    /// Overrides a connection-string property.
    /// </summary>
    public void Override( string key, string value )
    {
        // Keys are lowered with the invariant culture, so "Port", "PORT" and "port" all match;
        // keys not listed change nothing here.
        switch ( key.ToLowerInvariant() )
        {
        case "server":
            Server = value;

            break;
        case "port":
            Port = value.ToInteger();

            break;
        case "database":
            Database = value;

            break;
        case "username":
            Username = value;

            break;
        case "password":
            Password = value;

            break;
        case "includeviews":
            IncludeViews = value.ToBoolean();

            break;
        }

        // Runs for every key, including the ones handled above, so PostgresSsl decides by itself
        // which keys it takes.
        Ssl.Override( key, value );
    }
    

    /// <summary>
    /// Gets a hash of server, port, and database.
    /// </summary>
    public int GetDatabaseHash()
        => HashCode.Combine( Server,
                                Port,
                                Database );

    /// <summary>
    /// The debugger view shows Constants.DbPrefix followed by the database name, leaving server and
    /// credentials out.
    /// </summary>
    private string DebuggerDisplay()
        => $"{Constants.DbPrefix}{Database}";
}
