/*
 * Holds settings for a scalable cloud SQL database with SQL or client sign-in. Values can be
 * seeded from a general ConnInfo through FromConnInfo and then replaced one at a time by name
 * through Override. FromConnInfo returns early once Database or Password has content, so calling
 * it after those were set leaves them alone. ToString and PrintMembers rebuild the usual record
 * text by hand.
 */
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.Json.Serialization;
using Util.Json;
using Util.Json.Attributes;
using Util.Extensions;

namespace Meta.ConnInfos;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public record AzureSqlHyperscaleConnInfo : IToReport
{
    [JsonPropertyName( "Server" )]
    public string Server { get; set; } = "localhost";

    [JsonPropertyName( "Database" )]
    public string? Database { get; set; }

    [JsonPropertyName( "Username" )]
    public string? Username { get; set; }

    [ToReport( false, true )]
    [JsonPropertyName( "Password" )]
    public string? Password { get; set; }

    [JsonPropertyName( "ClientId" )]
    public string? ClientId { get; set; }

    [ToReport( false, true )]
    [JsonPropertyName( "ClientSecret" )]
    public string? ClientSecret { get; set; }
    [JsonPropertyName( "AuthenticationType" )]
    public SqlServerAuthenticationType AuthenticationType { get; set; } = SqlServerAuthenticationType.SqlServer;
    /// <summary>
    /// Combines only Server and Database, so entries differing only in credentials hash alike;
    /// HashCode values differ between processes and should not be stored.
    /// </summary>
    public int GetDatabaseHash() => HashCode.Combine( Server, Database );

    private string DebuggerDisplay => "Azure SQL SERVER: " + Database;
    /// <summary>
    /// Copies from info only when its type is AzureSqlHyperscale and neither Database nor Password
    /// already has content, so values set earlier are never overwritten; ClientId and ClientSecret
    /// are not copied.
    /// </summary>
    public void FromConnInfo( ConnInfo info )
    {
        if ( info.Type != EngineType.AzureSqlHyperscale
             || Database.HasContent()
             || Password.HasContent()
           )
        {
            return;
        }

        Server = info.Server;
        Username = info.Username;
        Password = info.Password;
        Database = info.Database;
        AuthenticationType = info.SqlServerAuthenticationType;
    }

    public void Override( string key, string value )
    {
        // Matching is case-insensitive, so "Database" and "DATABASE" both hit the database case;
        // unknown keys are ignored and a null key throws.
        switch ( key.ToLowerInvariant() )
        {
            case "server":
                Server = value;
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
            case "clientid":
                ClientId = value;
                break;
            case "clientsecret":
                ClientSecret = value;
                break;
            case "authenticationtype":
                // SqlServer is passed to ToEnum as the fallback value.
                AuthenticationType = value.ToEnum( SqlServerAuthenticationType.SqlServer );
                break;
        }
    }

    #region debug display

    /// <summary>
    /// Produces text shaped like a record's ToString, such as "AzureSqlHyperscaleConnInfo { Server
    /// = localhost, ... }"; the space before '}' is added because PrintMembers returns true.
    /// </summary>
    public override string ToString()
    {
        var builder = new StringBuilder( "AzureSqlHyperscaleConnInfo" );
        builder.Append( " { " );
        if ( PrintMembers( builder ) )
        {
            builder.Append( ' ' );
        }
        builder.Append( '}' );
        return builder.ToString();
    }

    protected virtual bool PrintMembers( StringBuilder builder )
    {
        RuntimeHelpers.EnsureSufficientExecutionStack();

        builder.Append( "Server = " ).Append( $"{Server}" );
        builder.Append( ", Database = " ).Append( $"{Database}" );
        builder.Append( ", Username = " ).Append( $"{Username}" );
        builder.Append( ", Password = " ).Append( Password.HasContent() ? "***" : "" );
        builder.Append( ", ClientId = " ).Append( $"{ClientId}" );
        builder.Append( ", ClientSecret = " ).Append( ClientSecret.HasContent() ? "***" : "" );
        builder.Append( ", AuthenticationType = " ).Append( $"{AuthenticationType}" );
        return true;
    }

    #endregion
}
