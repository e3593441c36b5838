/*
 * Holds storage connection settings for several sign-in methods and keeps the stored address tidy
 * as values arrive. The ConnectionString and AuthenticationType setters both run SetPrefix, so the
 * address is cut down for Sas and Anonymous whichever of the two is set last. SetFabricOneLakeUrl
 * chooses between a workspace-specific address from BuildFabricServerName and a shared default,
 * writing through the ConnectionString setter. ToString gives JSON.
 */
using System.ComponentModel.DataAnnotations;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.Json.Serialization;
using Util.Interfaces;
using Util.Json;
using Util.Json.Attributes;
using Util.Extensions;
using T=Meta.Tokens;

namespace Meta.ConnInfos;

[DebuggerDisplay("{debuggerDisplay,nq}")]
public record AzureConnInfo : ISerializableFragment, IToReport
{
    [JsonPropertyName( "AuthenticationType" )]
    [Display( Name = "Authentication Type" )]
    public AzureAuthenticationType AuthenticationType
    {
        get;
        set
        {
            field = value;
            SetPrefix();
        }
    } = AzureAuthenticationType.AadPassword;


    [JsonPropertyName( "Username" )]
    [Display( Name = "Username" )]
    public string Username { get; set; }


    [ToReport( false, false )]
    [JsonPropertyName( "Password" )]
    [Display( Name = "Password" )]
    public string Password { get; set; }


    [JsonPropertyName( "TenantId" )]
    [Display( Name = "Tenant ID" )]
    public string TenantId { get; set; }


    [JsonPropertyName( "ClientId" )]
    [Display( Name = "Client ID" )]
    public string ClientId { get; set; }


    [ToReport( false, false )]
    [JsonPropertyName( "ClientSecret" )]
    [Display( Name = "Client Secret" )]
    public string ClientSecret { get; set; }


    [ToReport( false, false )]
    [JsonPropertyName( "SasToken" )]
    [Display( Name = "SAS Token" )]
    public string SasToken
    {
        get;
        // Drops one leading '?', so "?sv=1&sig=x" becomes "sv=1&sig=x"; the == true comparison
        // lets null pass through unchanged.
        set => field = value?.StartsWithSimple( '?' ) == true ? value.Substring( 1 ) : value;
    }


    /// <summary>
    /// Backing field for ConnectionString; SetPrefix writes it directly rather than through the
    /// setter, so trimming does not re-enter the setter.
    /// </summary>
    private string connectionString = string.Empty;

    [JsonPropertyName( "ConnectionString" )]
    [Display( Name = "Connection URL" )]
    public string ConnectionString
    {
        get => connectionString;
        set
        {
            // Trailing slashes are removed and null becomes empty, so SetPrefix and
            // ConnectionStringWithContainer never see null.
            connectionString = value?.TrimEnd( '/' ) ?? string.Empty;
            SetPrefix();
        }
    }

    /// <summary>
    /// For Sas and Anonymous only, if T.AzStrings.DfsCoreWindows occurs in the address, everything
    /// from 17 characters past the start of that match onward is dropped; other types leave the
    /// address as it is.
    /// </summary>
    private void SetPrefix()
    {
        switch ( AuthenticationType )
        {
            case AzureAuthenticationType.Sas:
            case AzureAuthenticationType.Anonymous:
                int index = connectionString.IndexOfSimple( T.AzStrings.DfsCoreWindows );
                if ( index > -1 )
                {
                    connectionString = connectionString.Substring( 0, index + 17 );
                }
                break;

            // nothing to do by default
            default:
                return;
        }
    }

    /// <summary>
    /// Joins address and container with T.Punc.FSlash; with Container empty the result ends in that
    /// separator.
    /// </summary>
    public string ConnectionStringWithContainer() => $"{ConnectionString}{T.Punc.FSlash}{Container}";

    /// <summary>
    /// Uses the workspace address only when the server passes IsPrivateLinkServer and the workspace
    /// parses as a Guid; otherwise T.AzStrings.OneLakeDfsFabricWorkspace is stored. Both paths go
    /// through the ConnectionString setter, so its trimming and SetPrefix still apply.
    /// </summary>
    public void SetFabricOneLakeUrl( string server, string workspace )
    {
        ConnectionString = IsPrivateLinkServer( server ) && Guid.TryParse( workspace, out var id )
            ? BuildFabricServerName( id )
            : T.AzStrings.OneLakeDfsFabricWorkspace;

        return;

        // Example: "a.z0f.b" splits into three parts with "z0f" second, so it returns true;
        // "a.zg0.b" fails the hex check, and a null or dotless server has too few parts.
        static bool IsPrivateLinkServer( string server )
        {
            // Split the server URL into parts based on the '.' delimiter.
            var parts = ( server ?? string.Empty ).Split( '.' );

            // Check if the server URL has more than 2 parts before '.', if the second part has a length of 3,
            // if the second part starts with 'z' (or 'Z'), and the next two characters are hexadecimal digits.
            return parts.Length > 2 &&
                   parts[1].Length == 3 &&
                   char.ToLowerInvariant( parts[1][0] ) == 'z' &&
                   Uri.IsHexDigit( parts[1][1] ) &&
                   Uri.IsHexDigit( parts[1][2] );
        }
    }

    /// <summary>
    /// Format "N" gives 32 hex digits without hyphens; the path repeats that text with its first
    /// two characters as a middle segment, so an id starting "ab12" gives .../ab12…/ab/ab12….
    /// </summary>
    internal static string BuildFabricServerName( Guid id )
    {
        var str = id.ToString( "N" );
        return $"{T.AzStrings.OneLakeDfsFabric}/{str}/{str[..2]}/{str}";
    }

    [JsonPropertyName( "Container" )]
    [Display( Name = "Container" )]
    public string Container
    {
        get;
        // Slashes are trimmed from both ends and null becomes empty; Directory below follows the
        // same rule.
        set => field = value?.Trim( '/' ) ?? string.Empty;
    } = string.Empty;


    [JsonPropertyName( "Directory" )]
    [Display( Name = "Directory" )]
    public string Directory
    {
        get;
        set => field = value?.Trim( '/' ) ?? string.Empty;
    } = string.Empty;

    #region debug display

    public override string ToString() => this.ToJson();

    private string debuggerDisplay => $"{Container}{T.Punc.FSlash}{Directory}";

    /// <summary>
    /// Replaces the record's generated member listing, writing each property in declaration order;
    /// returning true tells the caller that members were written.
    /// </summary>
    protected virtual bool PrintMembers( StringBuilder builder )
    {
        RuntimeHelpers.EnsureSufficientExecutionStack();

        builder.Append( "AuthenticationType = " ).Append( $"{AuthenticationType}" );
        builder.Append( ", Username = " ).Append( $"{Username}" );
        builder.Append( ", Password = " ).Append( $"{Password}" );
        builder.Append( ", TenantId = " ).Append( $"{TenantId}" );
        builder.Append( ", ClientId = " ).Append( $"{ClientId}" );
        builder.Append( ", ClientSecret = " ).Append( $"{ClientSecret}" );
        builder.Append( ", SasToken = " ).Append( $"{SasToken}" );
        builder.Append( ", ConnectionString = " ).Append( $"{ConnectionString}" );
        builder.Append( ", Container = " ).Append( $"{Container}" );
        builder.Append( ", Directory = " ).Append( $"{Directory}" );
        return true;
    }

    #endregion
}
