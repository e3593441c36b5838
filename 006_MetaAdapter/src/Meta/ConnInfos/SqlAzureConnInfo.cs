/*
 * Holds Azure SQL connection settings as a mutable record with fixed JSON property names, where
 * Server and AuthenticationType start with defaults and Password carries a ToReport attribute.
 * FromConnInfo copies a general ConnInfo in only while neither Database nor Password has content,
 * and only for the Azure SQL engine type. Override changes single properties by a case-insensitive
 * key. Both methods write through the same public setters, so an Override made after FromConnInfo
 * wins. GetDatabaseHash combines only Server and Database.
 */
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.Json.Serialization;
using Util.Extensions;
using Util.Json;
using Util.Json.Attributes;

namespace Meta.ConnInfos;

/// <summary>
/// Represents the connection information for connecting to a Microsoft Azure SQL database, including server, database,
/// authentication, and credential details.
/// </summary>
/// <param name="Server">The hostname or IP address of the Azure SQL server to connect to.</param>
/// <param name="Database">The name of the Azure SQL database to connect to.</param>
/// <param name="Username">The username to use when authenticating to the database</param>
/// <param name="Password">The password to use when authenticating to the database.</param>
/// <param name="ClientId">The client id of the Azure account to use when authenticating via Azure-based authentication.</param>
/// <param name="ClientSecret">The client secret of the Azure account to use when authenting via Azure-based authentication.</param>
/// <param name="AuthenticationType">The method to use when authenticating against the Azure SQL server.</param>
[DebuggerDisplay( "{DebuggerDisplay,nq}" )]
public record SqlAzureConnInfo : IToReport
{
    /// <inheritdoc />
    protected SqlAzureConnInfo( SqlAzureConnInfo original )
    {
        // Copy constructor used by with expressions. It copies all seven properties one to one, so
        // a new property must also be copied here to survive cloning.
        Server = original.Server;
        Database = original.Database;
        Username = original.Username;
        Password = original.Password;
        ClientId = original.ClientId;
        ClientSecret = original.ClientSecret;
        AuthenticationType = original.AuthenticationType;
    }

    /// <inheritdoc />
    public SqlAzureConnInfo() { }

    /// <summary>
    /// Drives the DebuggerDisplay attribute, showing for example SqlAzureDatabase: Orders.
    /// </summary>
    private string DebuggerDisplay => $"SqlAzureDatabase: {Database}";

    /// <summary>
    /// The hostname or IP address of the Azure SQL server to connect to.
    /// </summary>
    [JsonPropertyName( "Server" )]
    public string? Server { get; set; } = StringResolver.GetString( 1332325713 );

    /// <summary>
    /// The name of the Azure SQL database to connect to.
    /// </summary>
    [JsonPropertyName( "Database" )]
    public string? Database { get; set; }

    /// <summary>
    /// The username to use when authenticating to the database
    /// </summary>
    [JsonPropertyName( "Username" )]
    public string? Username { get; set; }

    /// <summary>
    /// The password to use when authenticating to the database.
    /// </summary>
    [ToReport( false, true ), JsonPropertyName( "Password" )]
    public string? Password { get; set; }

    /// <summary>
    /// The client id of the Azure account to use when authenticating via Azure-based authentication.
    /// </summary>
    [JsonPropertyName( "ClientId" )]
    public string? ClientId { get; set; }

    /// <summary>
    /// The client secret of the Azure account to use when authenting via Azure-based authentication.
    /// </summary>
    [ToReport( false, true ), JsonPropertyName( "ClientSecret" )]
    public string? ClientSecret { get; set; }

    /// <summary>
    /// The method to use when authenticating against the Azure SQL server.
    /// </summary>
    /// <seealso cref="SqlServerAuthenticationType" />
    [JsonPropertyName( "AuthenticationType" )]
    public SqlServerAuthenticationType AuthenticationType { get; set; } = SqlServerAuthenticationType.SqlServer;

    /// <inheritdoc />
    public int GetDatabaseHash() => HashCode.Combine( Server, Database );

    private string GetDbNameSpace() => $"sqlAzure://{Database}";

    /// <summary>
    /// Initializes the connection information based on the provided connection configuration.
    /// </summary>
    /// <param name="info">The connection configuration to use for initializing the connection information.</param>
    public void FromConnInfo( ConnInfo info )
    {
        // The whole copy is skipped unless the source engine is SqlAzure. It is also skipped when
        // either Database or Password already has content, so values read earlier are kept as a
        // set rather than merged field by field.
        if( info.Type != EngineType.SqlAzure || this.Database.HasContent() || Password.HasContent() )
            return;

        // Copies five values as they are; ClientId and ClientSecret are never taken from the
        // ConnInfo.
        Server = info.Server;
        Username = info.Username;
        Password = info.Password;
        Database = info.Database;
        AuthenticationType = info.SqlServerAuthenticationType;
    }

    /// <summary>
    /// Sets the specified property to the given value based on the provided key name.
    /// </summary>
    /// <param name="key">The name of the property to override. Must match a supported property name.</param>
    /// <param name="value">The value to assign to the specified property.</param>
    public void Override( string key, string value )
    {
        // Lowercasing makes key matching case-insensitive, so ClientSecret and CLIENTSECRET reach
        // the same case. Unlisted keys fall through with no change and no error, and a null key
        // throws NullReferenceException here.
        switch( key.ToLowerInvariant() )
        {
            case "server": Server = value; break;
            case "database": Database = value; break;
            case "username": Username = value; break;
            case "password": Password = value; break;
            case "clientid": ClientId = value; break;
            case "clientsecret": ClientSecret = value; break;
            // Both key spellings set AuthenticationType.
            case "sqlserverauthenticationtype":
            case "authenticationtype":
                // ToEnum receives SqlServer, the property's own starting value, as its second
                // argument.
                AuthenticationType = value.ToEnum( SqlServerAuthenticationType.SqlServer );
                break;
        }
    }

    /// <inheritdoc />
    public override string ToString()
    {
        // The type name is a literal, so a derived record that does not override ToString still
        // prints SqlAzureConnInfo.
        var str = new StringBuilder( "SqlAzureConnInfo" );
        str.Append( " { " );

        if( PrintMembers( str ) )
            str.Append( ' ' );
        str.Append( '}' );

        return str.ToString();
    }

    /// <inheritdoc />
    protected virtual bool PrintMembers( StringBuilder builder )
    {
        // Throws InsufficientExecutionStackException rather than overflowing when record printing
        // nests deeply.
        RuntimeHelpers.EnsureSufficientExecutionStack();

        builder.Append( $"Server = {Server}, " );
        builder.Append( $"Database = {Database}, " );
        builder.Append( $"Username = {Username}, " );
        builder.Append( $"Password = {( Password.HasContent() ? "***" : "" )}, " );
        builder.Append( $"ClientId = {ClientId}, " );
        builder.Append( $"ClientSecret = {( ClientSecret.HasContent() ? "***" : "" )}, " );
        // Enum ToString writes the member name, such as SqlServer. This last entry has no trailing
        // separator.
        builder.Append( $"AuthenticationType = {AuthenticationType.ToString()}" );

        return true;
    }
}
