/*
 * Connects to InterBase/Firebird servers through the LCPI IBProvider OLE DB provider. The
 * constructor builds the provider connection string at once from the stored ConnInfo, so later
 * changes to the info do not reach that connection. The string carries the data source,
 * credentials, dialects, client library, charset and role. DataReader runs SQL on that one shared
 * connection, and CreateDatabase reuses the same string with extra keys to create a new database.
 */
namespace MetaAdapter.Dbs.InterBase;

using System;
using System.Data;
using System.Data.Common;
using System.IO;
using Meta;
using lcpi.data.oledb;
using Util.Extensions;
using Util;

/// <summary>
///     Database connection class for InterBase/Firebird.
/// </summary>
public class InterbaseConn : Conn
{
    public InterbaseConn(ConnInfo info)
    {
        ConnectionInfo = info;
        DbConnection = new OleDbConnection(BuildConnectionString());
    }

    /// <summary>
    /// Debug builds always use one provider name; other builds choose by process bitness.
    /// </summary>
    protected static string LcpiProviderName => Util.Helper.IsDebug switch {
        false => Environment.Is64BitProcess ? "LCPI.IBProvider.2008.NET4.2" : "LCPI.IBProvider.NET4.2",
        true => "LCPI.IBProvider.NET6.0"
    };

    protected override string BuildConnectionString()
    {
        var cs = new OleDbConnectionStringBuilder {
            Provider = LcpiProviderName
        };
        // For example, server "srv", port 3050 and database "/db/a.fdb" give "srv/3050:/db/a.fdb".
        // A port of zero or less drops the "/port" part, giving "srv:/db/a.fdb".
        cs.Add("Data Source", ConnectionInfo.Server + (ConnectionInfo.Port > 0 ? $"/{ConnectionInfo.Port}" : null) + $":{ConnectionInfo.Database}");
        cs.Add("User ID", ConnectionInfo.Username);
        cs.Add("Password", ConnectionInfo.Password);
        cs.Add("DBDialect", "3");
        cs.Add("SQLDialect", ConnectionInfo.FirebirdDialect);

        // Client Library
        cs.Add("IBNDSource", "Firebird");
        cs.Add("Services", "None");
        // The library path is added only when the file exists, under the key that matches the
        // process bitness.
        if (File.Exists(ConnectionInfo.ClientLibrary)) {
            var ProviderLibraryKey = Environment.Is64BitProcess ? "UnmanagedProviderLibrary64" : "UnmanagedProviderLibrary32";
            cs.Add(ProviderLibraryKey, ConnectionInfo.ClientLibrary);
        }

        // Character Set
        if (ConnectionInfo.Charset.HasContent()) {
            cs.Add("Charset", ConnectionInfo.Charset);
        }

        // Role
        if (ConnectionInfo.Role.HasContent()) {
            cs.Add("RoleName", ConnectionInfo.Role);
        }

        // Turn off OLE DB resource pooling
        cs.OleDbServices &= ~1;
        return cs.ConnectionString;
    }

    private OleDbConnection connx => (OleDbConnection)DbConnection;

    public override IDataReader DataReader(string sql)
    {
        // The command runs on the shared connection, which must already be open; the caller owns
        // the returned reader.
        var cmd = new OleDbCommand {
            CommandText = sql,
            Connection = connx,
            CommandTimeout = CommandTimeoutSeconds
        };
        return cmd.ExecuteReader();
    }

    /// <summary>
    ///     Creates the database specified in a new ConnectInfo object.
    /// </summary>
    public static void CreateDatabase(ConnInfo info)
    {
        // This instance is built only for its connection string. The dialect is always appended,
        // and the charset key only when the charset is non-empty.
        var conn = new InterbaseConn(info);
        using var helperConnection = conn.DbConnection;
        // Connection String
        var connStr = $"{conn.NativeConnectionString};SQLDIALECT={info.FirebirdDialect}";
        if (!string.IsNullOrEmpty(info.Charset)) {
            connStr += ";CHARSET=" + info.Charset;
        }

        // Create OLE DB Connection object using Connection String.
        using var dbConn = new OleDbConnection(connStr);
        // Create the database
        dbConn.CreateDatabase();
    }
}
