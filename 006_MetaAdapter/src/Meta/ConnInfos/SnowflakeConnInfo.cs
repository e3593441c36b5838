/*
 * Holds Snowflake connection settings as a mutable record whose properties serialize under fixed
 * JSON names, with Password marked by a ToReport attribute. Host is normalized in its setter, so
 * every assignment path stores only the last slash-separated segment, including JSON reading and
 * the copy constructor behind with expressions. ToString and PrintMembers replace the record's
 * generated text form. GetDatabaseHash combines only Host, Database, Port and Schema, so changing
 * the warehouse, credentials or role leaves that hash the same.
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
/// Represents the connection information required to connect to a Snowflake database, including host, database, port,
/// warehouse, authentication credentials, role, and schema details.
/// </summary>
/// <remarks>Use this class to specify all necessary parameters for establishing a connection to a
/// Snowflake database. All properties are nullable except for Port. This type supports value semantics and can be
/// used as a key in collections or compared for equality.
/// For more details, see the Snowflake connection documentation.</remarks>
/// <param name="Host">The host name of the Snowflake account, excluding the URL.</param>
/// <param name="Database">The name of the Snowflake database to connect to.</param>
/// <param name="Port">The port number used to connect to the Snowflake database. The default is 443.</param>
/// <param name="Warehouse">The name of the Snowflake warehouse to use for the connection.</param>
/// <param name="Username">The username for authenticating with Snowflake.</param>
/// <param name="Password">The password for authenticating with Snowflake.</param>
/// <param name="Role">The name of the Snowflake role to assume for the connection. If unspecified, will use the role assigned to the user.</param>
/// <param name="Schema">The name of the Snowflake schema to use for the connection.</param>
/// <see href="https://docs.snowflake.com/en/developer-guide/csharp/csharp-driver#connecting-using-the-connection-pool" />
[DebuggerDisplay( "{DebuggerDisplay,nq}" )]
public record SnowflakeConnInfo : IToReport
{
    /// <inheritdoc />
    protected SnowflakeConnInfo( SnowflakeConnInfo original )
    {
        // Used by with expressions to clone the record. Host goes through its normalizing setter
        // again, which leaves an already normalized value unchanged because it holds no slash.
        Host = original.Host;
        Database = original.Database;
        Port = original.Port;
        Warehouse = original.Warehouse;
        Username = original.Username;
        Password = original.Password;
        Role = original.Role;
        Schema = original.Schema;
    }

    /// <inheritdoc />
    public SnowflakeConnInfo() { }

    /// <summary>
    /// Feeds the DebuggerDisplay attribute, so the debugger shows only the database name, for
    /// example SnowflakeDatabase: SALES.
    /// </summary>
    private string DebuggerDisplay => $"SnowflakeDatabase: {Database}";

    /// <summary>
    /// The host name of the Snowflake account, excluding the URL.
    /// </summary>
    [JsonPropertyName( "Host" )]
    public string? Host
    {
        get; set => field = value?.Trim().Split( '/' ).LastOrDefault();
    } = "your_account";

    /// <summary>
    /// The name of the default Snowflake database to connect to.
    /// </summary>
    [JsonPropertyName( "Database" )]
    public string? Database { get; set; }

    /// <summary>
    /// The port number used to connect to the Snowflake database.
    /// </summary>
    [JsonPropertyName( "Port" )]
    public int Port { get; set; } = 443;

    /// <summary>
    /// The name of the Snowflake warehouse to use for the connection.
    /// </summary>
    [JsonPropertyName( "Warehouse" )]
    public string? Warehouse { get; set; }

    /// <summary>
    /// The name of the Snowflake user for the connection.
    /// </summary>
    [JsonPropertyName( "Username" )]
    public string? Username { get; set; }

    /// <summary>
    /// The password for the Snowflake user to authenticate with.
    /// </summary>
    [ToReport( false, false ), JsonPropertyName( "Password" )]
    public string? Password { get; set; }

    /// <summary>
    /// The name of the Snowflake role to assume for the connection.
    /// </summary>
    /// <remarks>
    /// This is the value for the ROLE parameter.
    /// <para>If unspecified, will use the role setting for the Username.</para>
    /// </remarks>
    [JsonPropertyName( "Role" )]
    public string? Role { get; set; } = "PUBLIC";

    /// <summary>
    /// The name of the Snowflake schema to use for the connection.
    /// </summary>
    [JsonPropertyName( "Schema" )]
    public string? Schema { get; set; }

    /// <inheritdoc />
    public int GetDatabaseHash() => HashCode.Combine( Host, Database, Port, Schema );

    private string GetDbNameSpace() => $"snowflake://{Database}";

    /// <inheritdoc />
    public override string ToString()
    {
        // The type name is a literal, so a derived record that does not override ToString still
        // prints SnowflakeConnInfo.
        var str = new StringBuilder( "SnowflakeConnInfo" );
        str.Append( " { " );

        // PrintMembers here always returns true, so the output always has a space before the
        // closing brace.
        if( PrintMembers( str ) )
            str.Append( ' ' );
        str.Append( '}' );

        return str.ToString();
    }

    /// <inheritdoc />
    protected virtual bool PrintMembers( StringBuilder builder )
    {
        // Throws InsufficientExecutionStackException before the stack runs out, which guards
        // deeply nested record printing.
        RuntimeHelpers.EnsureSufficientExecutionStack();

        // Members are written in declaration order, each followed by a comma and a space except
        // the last, which leaves the closing spacing to ToString.
        builder.Append( $"Host = {Host}, " );
        builder.Append( $"Database = {Database}, " );
        builder.Append( $"Port = {Port}, " );
        builder.Append( $"Warehouse = {Warehouse}, " );
        builder.Append( $"Username = {Username}, " );
        builder.Append( $"Password = {( Password.HasContent() ? "***" : "" )}, " );
        builder.Append( $"Role = {Role}, " );
        builder.Append( $"Schema = {Schema}" );

        return true;
    }
}
