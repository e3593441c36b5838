/*
 * Holds JSON-serialized connection settings for a SQL endpoint, and some fields have display
 * names. Unlike the other records, it does not derive from FabricConnInfo and builds no storage
 * settings.
 */
using System.Diagnostics;
using System.Text.Json.Serialization;
using Util.Json;
using Util.Json.Attributes;

namespace Meta.ConnInfos;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public partial record FabricSqlConnInfo : IToReport
{
    /// <summary>
    /// JSON that omits Server or AuthenticationType keeps these defaults, because System.Text.Json
    /// runs this constructor and then sets only the properties that are present.
    /// </summary>
    public FabricSqlConnInfo()
    {
        Server = "Prod";
        AuthenticationType = SqlServerAuthenticationType.AadPassword;
    }

    [JsonPropertyName("Server")] public string Server { get; set; }
    [JsonPropertyName("Database")] public string Database { get; set; }
    [JsonPropertyName("DbUniqueId")] [System.ComponentModel.DataAnnotations.Display(Name = "Database Unique ID")] public string DbUniqueId { get; set; }
    [JsonPropertyName("Username")] public string Username { get; set; }
    [ToReport(false, false)] [JsonPropertyName("Password")] public string Password { get; set; }
    [JsonPropertyName("ClientId")] [System.ComponentModel.DataAnnotations.Display(Name = "Client ID")] public string ClientId { get; set; }

    [ToReport(false, false)]
    [JsonPropertyName("ClientSecret")]
    [System.ComponentModel.DataAnnotations.Display(Name = "Client Secret")]
    public string ClientSecret { get; set; }

    [JsonPropertyName("AuthenticationType")] public SqlServerAuthenticationType AuthenticationType { get; set; }

    /// <summary>
    /// Only Server and Database feed the hash. Connections that differ in credentials or
    /// authentication therefore hash the same.
    /// </summary>
    public int GetDatabaseHash() => HashCode.Combine(this.Server, this.Database);

    private string GetDbFilenameSuffix() => "FabricSql" + this.Database;
}
