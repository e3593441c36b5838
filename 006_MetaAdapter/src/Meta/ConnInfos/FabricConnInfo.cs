/*
 * Base for warehouse-style SQL connection settings shared by derived records, holding server,
 * database, sign-in fields and an AadMfa default. A static IsPrivateLinkServer lets callers check
 * a server address without an instance, and GetDatabaseHash identifies a server and database pair.
 * ToString writes record-style text whose member list comes from the virtual PrintMembers, so
 * derived records can extend it.
 */
using System.ComponentModel.DataAnnotations;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.Json.Serialization;
using Util.Json;
using Util.Json.Attributes;

namespace Meta.ConnInfos;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public abstract record FabricConnInfo : IToReport
{
    [JsonPropertyName( "Server" )]
    [Display( Name = "Server" )]
    public string Server { get; set; }

    [JsonPropertyName( "Database" )]
    [Display( Name = "Database" )]
    public string Database { get; set; }

    [JsonPropertyName( "DatabaseId" )]
    [Display( Name = "Database ID" )]
    public string DatabaseId { get; set; }

    [JsonPropertyName( "Username" )]
    [Display( Name = "Username" )]
    public string Username { get; set; }

    [JsonPropertyName( "ClientId" )]
    [Display( Name = "Client ID" )]
    public string ClientId { get; set; }

    [JsonPropertyName( "TenantId" )]
    [Display( Name = "Tenant ID" )]
    public string TenantId { get; set; }

    [ToReport( false, false )]
    [JsonPropertyName( "ClientSecret" )]
    [Display( Name = "Client Secret" )]
    public string ClientSecret { get; set; }

    [JsonPropertyName( "AuthenticationType" )]
    [Display( Name = "Authentication Type" )]
    public SqlServerAuthenticationType AuthenticationType { get; set; } = SqlServerAuthenticationType.AadMfa;

    /// <summary>
    /// Example: "ws.z3a.host" gives parts "ws", "z3a" and "host", and "z3a" is three characters,
    /// starts with z and ends in two hex digits, so it is true; a null server becomes empty and
    /// yields one part, so false. AzureConnInfo repeats this rule.
    /// </summary>
    public static bool IsPrivateLinkServer( string server )
    {
        // Split the server URL into parts based on the '.' delimiter.
        var parts = ( server ?? string.Empty ).Split( '.' );

        // Check if the server URL has more than 2 parts before '.', if the second part has a length of 3,
        // if the second part starts with 'z' (or 'Z'), and the next two characters are hexadecimal digits.
        return parts.Length > 2 &&
               parts[ 1 ].Length == 3 &&
               char.ToLowerInvariant( parts[ 1 ][ 0 ] ) == 'z' &&
               Uri.IsHexDigit( parts[ 1 ][ 1 ] ) &&
               Uri.IsHexDigit( parts[ 1 ][ 2 ] );
    }

    /// <summary>
    /// Only Server and Database take part, so credential changes do not alter the value.
    /// </summary>
    public int GetDatabaseHash() => HashCode.Combine( Server, Database );

    /// <summary>
    /// Uses the runtime type name, so a derived record shows its own name.
    /// </summary>
    protected string DebuggerDisplay => GetType().Name + " " + Database;

    #region debug display

    /// <summary>
    /// The prefix is always the literal "FabricConnInfo" even for derived records, unlike
    /// DebuggerDisplay.
    /// </summary>
    public override string ToString()
    {
        var builder = new StringBuilder( "FabricConnInfo" );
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
        builder.Append( ", DatabaseId = " ).Append( $"{DatabaseId}" );
        builder.Append( ", Username = " ).Append( $"{Username}" );
        builder.Append( ", ClientId = " ).Append( $"{ClientId}" );
        builder.Append( ", TenantId = " ).Append( $"{TenantId}" );
        builder.Append( ", ClientSecret = " ).Append( string.IsNullOrEmpty( ClientSecret ) ? string.Empty : "***" );
        builder.Append( ", AuthenticationType = " ).Append( $"{AuthenticationType}" );
        return true;
    }

    #endregion
}
