using System.Data.Common;
using System.Net;
using System.Net.Sockets;
using System.Text.RegularExpressions;
using Meta;
using Meta.ConnInfos;
using Meta.Interfaces;
using MetaAdapter.Dbs.Db2.iSeries;
using Microsoft.Data.SqlClient;
using Teradata.Client.Provider;
using Xunit;

namespace MetaAdapter.Tests;

/// <summary>
/// Creator registers every adapter of the assembly; these engines have no server here (their
/// providers are stand-ins or their servers aren't installed), so making the adapter is the job
/// that can be tried.
/// </summary>
public sealed class CreatorTests
{
    [Theory]
    [InlineData(EngineType.Advantage)]
    [InlineData(EngineType.GuptaSqlBase)]
    [InlineData(EngineType.NexusDB)]
    [InlineData(EngineType.NuoDb)]
    [InlineData(EngineType.Pervasive)]
    [InlineData(EngineType.SQLCE)]
    [InlineData(EngineType.VistaDB)]
    [InlineData(EngineType.Teradata)]
    [InlineData(EngineType.DB2iSeries)]
    [InlineData(EngineType.Informix)]
    [InlineData(EngineType.FileMaker)]
    [InlineData(EngineType.Progress)]
    [InlineData(EngineType.QuickBooks)]
    [InlineData(EngineType.SQLServer)]
    [InlineData(EngineType.SqlAzure)]
    [InlineData(EngineType.Aps)]
    [InlineData(EngineType.LocalDb)]
    [InlineData(EngineType.Firebird)]
    [InlineData(EngineType.Interbase)]
    [InlineData(EngineType.DB2Luw)]
    [InlineData(EngineType.DB2zOS)]
    [InlineData(EngineType.SybaseAsa)]
    [InlineData(EngineType.SybaseAse)]
    [InlineData(EngineType.SybaseIq)]
    [InlineData(EngineType.Oracle)]
    [InlineData(EngineType.Vertica)]
    [InlineData(EngineType.VerticaOdbc)]
    [InlineData(EngineType.Ingres)]
    [InlineData(EngineType.Excel)]
    [InlineData(EngineType.Netezza)]
    public void NewDatabase_makes_the_adapter_of_an_engine_that_cannot_run_here(EngineType engine)
    {
        // The DB2 adapters pick their default schema from the user name, so the profile names one.
        var db = Creator.NewDatabase(new ConnInfo(engine) { Username = "tester" });
        Assert.NotNull(db);
        Assert.Equal(engine, db.Engine.Type);
    }

    /// <summary>The Firebird comment statements give the comment and, below version 2, the names they look up as quoted literals.</summary>
    [Theory]
    [InlineData(null, "UPDATE RDB$RELATIONS SET RDB$DESCRIPTION = 'it''s' WHERE RDB$RELATION_NAME = 'ORDERS'",
        "UPDATE RDB$RELATION_FIELDS SET RDB$DESCRIPTION = 'it''s' WHERE RDB$RELATION_NAME = 'ORDERS' and RDB$FIELD_NAME = 'ID'")]
    [InlineData("3.0", "COMMENT ON TABLE ORDERS IS 'it''s'", "COMMENT ON COLUMN ORDERS.ID IS 'it''s'")]
    public void The_Firebird_comment_statements_quote_their_literals(string version, string table, string column)
    {
        var db = Creator.NewDatabase(new ConnInfo(EngineType.Firebird) { Server = "localhost", Port = 3050, Database = "orders.fdb", Username = "tester" });
        db.ParentServer!.Version = version;
        Assert.Equal([table, column], [db.TableCommentSql(new QualifiedName("ORDERS"), "it's"), db.ColumnCommentSql(new QualifiedName("ORDERS"), "ID", "it's")]);
    }

    [Fact]
    public void A_select_from_a_view_quotes_the_view_name_as_its_engine_does()
    {
        var db = (Database)Creator.NewDatabase(new ConnInfo(EngineType.Postgres))!;
        var view = new QualifiedName("sales", "Order Totals");
        Assert.EndsWith("sales.\"Order Totals\"", db.SelectFromView(view, "*", null));
    }

    [Fact]
    public void A_NuoDB_target_takes_unsigned_integers_in_a_wider_signed_type()
    {
        // an unsigned column's top values lie past the signed type of its size
        var engine = Creator.NewDatabase(new ConnInfo(EngineType.NuoDb))!.Engine;
        Assert.Equal(ColumnType.I4, engine.SanitizedDataType(new ColumnDataType(EngineType.MySQL, ColumnType.UI2)).ColumnType);
        Assert.Equal(ColumnType.I8, engine.SanitizedDataType(new ColumnDataType(EngineType.MySQL, ColumnType.UI4)).ColumnType);
    }

    [Fact]
    public void An_Access_target_takes_a_binary_column_longer_than_a_field_as_a_BLOB()
    {
        // a binary field holds at most 255 bytes, as a text field 255 characters; a longer one is a BLOB
        var engine = new Meta.Engines.AccessEngine();
        Assert.Equal(ColumnType.BLOB, engine.SanitizedDataType(new ColumnDataType(EngineType.MySQL, ColumnType.VARBINARY) { Precision = 4000 }).ColumnType);
        Assert.Equal(ColumnType.BLOB, engine.SanitizedDataType(new ColumnDataType(EngineType.MySQL, ColumnType.BINARY) { Precision = 4000 }).ColumnType);
        var small = engine.SanitizedDataType(new ColumnDataType(EngineType.MySQL, ColumnType.VARBINARY) { Precision = 16 });
        Assert.Equal((ColumnType.VARBINARY, 16), (small.ColumnType, small.Precision));
    }

    [Fact]
    public void NewDatabase_makes_the_cloud_SQL_Server_adapter_for_a_service_principal_not_yet_given_its_client()
    {
        // The client id and secret are not taken from the plain profile fields, so they are unset here.
        var info = new ConnInfo(EngineType.SqlAzure)
        {
            SqlAzureConnInfo = new SqlAzureConnInfo
            {
                Server = "tester.database.windows.net",
                Database = "orders",
                AuthenticationType = SqlServerAuthenticationType.AadServicePrincipal
            }
        };
        var db = Creator.NewDatabase(info);
        Assert.NotNull(db);
        Assert.Equal(EngineType.SqlAzure, db.Engine.Type);
    }

    [Fact]
    public void Connect_to_a_VistaDB_file_gives_the_provider_the_file_as_its_data_source()
    {
        // The stand-in provider opens nothing, so Connect fails after it set the connection string.
        var db = (MetaAdapter.Dbs.VistaDb.VistaDbDatabase)Creator.NewDatabase(new ConnInfo(EngineType.VistaDB) { Database = "orders.vdb5" });
        Assert.Throws<InvalidOperationException>(db.Connect);
        var parts = new System.Data.Common.DbConnectionStringBuilder { ConnectionString = db.NativeConnection.ConnectionString };
        Assert.Equal("|DataDirectory|orders.vdb5", parts["Data Source"]);
    }

    [Fact]
    public void A_case_sensitive_SQL_Server_column_with_no_collation_is_written_with_a_full_collation_name()
    {
        // SQL Server takes only a full collation name after COLLATE; the case sensitivity picks its CS or CI form.
        var db = Creator.NewDatabase(new ConnInfo(EngineType.SQLServer) { Username = "tester" });
        var column = new MetaAdapter.Dbs.SqlServer.SqlColumn("code", db.Engine);
        column.DataType.ColumnType = ColumnType.VARCHAR;
        column.DataType.Precision = 10;
        column.CharacterSet = "LATIN";
        column.CaseSpecific = true;
        Assert.EndsWith(" COLLATE Latin1_General_CS_AS NULL", column.Ddl(db, false));
    }

    [Fact]
    public async Task Listing_the_databases_of_a_Teradata_server_opens_a_connection()
    {
        // The listing runs its query on a connection of its own; with no server named, the provider refuses it.
        var db = (IDatabaseList)Creator.NewDatabase(new ConnInfo(EngineType.Teradata) { Port = 1025, Username = "tester" });
        await Assert.ThrowsAsync<TdException>(db.GetDatabaseList);
    }

    [Fact]
    public async Task Listing_the_databases_of_a_SQL_Server_opens_a_connection()
    {
        // The listing runs its query on a connection of its own; a listener that hangs up ends its handshake.
        using var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        _ = Task.Run(async () => { while (true) using (await listener.AcceptTcpClientAsync()) { } });
        var port = ((IPEndPoint)listener.LocalEndpoint).Port;
        var db = (IDatabaseList)Creator.NewDatabase(new ConnInfo(EngineType.SQLServer) { Server = "127.0.0.1", Port = port, Username = "tester", Password = "x" });
        await Assert.ThrowsAsync<SqlException>(db.GetDatabaseList);
    }

    // Hidden keywords are read as their #id placeholders; each is made a keyword of its own, "k" and the id.
    static DbConnectionStringBuilder Parse(string connectionString)
        => new() { ConnectionString = Regex.Replace(connectionString, "#(\\d+)", ";k$1=") };

    [Fact]
    public void The_DB2_iSeries_connection_string_keeps_a_password_with_a_semicolon_whole()
    {
        var info = new ConnInfo(EngineType.DB2iSeries) { Server = "as400", Port = 446, Database = "orders", Username = "tester", Password = "pa;ss" };
        Assert.Equal("pa;ss", Parse(Db2iSeriesConn.GetConnectionString(info))["k1332243389"]);
    }

    [Theory]
    [InlineData(EngineType.Advantage)]
    [InlineData(EngineType.SQLCE)]
    [InlineData(EngineType.VistaDB)]
    public void The_connection_string_keeps_a_password_with_a_semicolon_whole(EngineType engine)
    {
        var conn = Creator.NewDatabase(new ConnInfo(engine) { Database = "orders", Username = "tester", Password = "pa;ss" }).ParentServer!.Connection;
        conn.UseDatabase("orders");
        Assert.Contains("pa;ss", Parse(conn.NativeConnectionString).Values.Cast<object>());
    }
}
